namespace HMI.Core.Infrastructure.DeviceAccess
{
    using System;
    using System.Collections.Generic;
    using HMI.Core.Infrastructure.Interfaces;

    /// <summary>
    /// Represents the data model updated event arguments.
    /// </summary>
    [Serializable]
    public class DataModelUpdatedEventArgs : EventArgs
    {
        /// <summary>
        /// Represents the data model updated event arguments constructor.
        /// </summary>
        /// <param name="inputArgs">Input Arguments.</param>
        /// <param name="currentLanguage">The current language.</param>
        /// <param name="updateReason">Data Model Update reason.</param>
        public DataModelUpdatedEventArgs(IEnumerable<IArgument> inputArgs, string currentLanguage, DataModelUpdateReason updateReason)
        {
            this.CurrentLanguage = currentLanguage;
            this.UpdateReason = updateReason;
            // The arguments are copied into a new list, so later changes to the caller's
            // collection do not change this event. The argument objects themselves are shared.
            // Null inputArgs throws.
            this.Arguments = new List<IArgument>(inputArgs);
        }

        /// <summary>
        /// Gets the current lanaguage text table.
        /// </summary>
        public string CurrentLanguage { get; internal set; }

        /// <summary>
        /// Gets the datamodel update reason.
        /// </summary>
        public DataModelUpdateReason UpdateReason { get; internal set; }

        /// <summary>
        /// Gets and sets the arguments to update the datatable.
        /// </summary>
        public List<IArgument> Arguments { get; set; }
    }
}
