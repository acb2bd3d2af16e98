using System;

namespace HMI.Core.Infrastructure
{
    /// <summary>
    /// Represents a pair of strings assigned for name and value.
    /// </summary>
    [Serializable]
    public class NameValuePair
    {
        /// <summary>
        /// Fields have no setters, so a pair cannot be changed after construction.
        /// </summary>
        private string name;
        private string value;

        /// <summary>
        /// Constructs a pair of strings assigned for name and value.
        /// </summary>
        public NameValuePair(string name, string value)
        {
            this.name = name;
            this.value = value;
        }

        /// <summary>
        /// Constructs pair of strings assigned for name and value.
        /// </summary>
        public NameValuePair()
        {
            // The parameterless form leaves both members null; it also serves serializers that
            // need a default constructor.
            this.name = null;
            this.value = null;
        }

        /// <summary>
        /// Gets name of the pair.
        /// </summary>
        public string Name
        {
            get
            {
                return this.name;
            }
        }

        /// <summary>
        /// Gets value of the pair.
        /// </summary>
        public string Value
        {
            get
            {
                return this.value;
            }
        }
    }

}
