namespace HMI.Runtime.FDT1.Infrastructure.XMLModel
{
    /// <summary>
    /// One argument of an XML argument file (a serialized List&lt;XmlArgument&gt;), in the same
    /// order as the DTM's function arguments. ArgumentType, when given, is an ArgumentType name.
    /// </summary>
    public class XmlArgument
    {
        public string Name { get; set; }

        public string DefaultValue { get; set; }

        public string Unit { get; set; }

        public string CommItem { get; set; }

        public string ArgumentType { get; set; }
    }
}
