namespace LANTAVIA.Libraries
{
    /// <summary>
    /// provides constants, which provide information about general used library properties
    /// </summary>
    public class CAssemblyInfo
    {
        /// <summary>
        /// reveals the build version, that all DTM main must obtain to proceed successfully
        /// </summary>
        public const string DtmMasterVersion = "1.20.0.27";

        /// <summary>
        /// reveals the company identity for the DTM assemblies
        /// </summary>
        public const string Company = "Northwind GmbH";

        /// <summary>
        /// reveals the copyright string for the DTM assemblies
        /// </summary>
        public const string Copyright = "Copyright © Northwind GmbH 2006-2017";

        /// <summary>
        /// reveals the product name for the regular DTM assemblies
        /// </summary>
        public const string Product = "Classlibrary";

        /// <summary>
        /// reveals the relative path to the DTM strong name key file
        /// </summary>
        public const string DTMMasterKeyFile = @"..\..\..\..\..\MIDETRA_DTMMaster.snk";

        #region Individual Library Versions

        /// <summary>
        /// delivers the current version (revision) of the assembily CoreLibrary
        /// </summary>
        public const string CoreVersion = "1.20.0.27";

        /// <summary>
        /// delivers the current version (revision) of the assembily EventLogLibrary
        /// </summary>
        public const string EventLogVersion = "1.20.0.27";

        /// <summary>
        /// delivers the current version (revision) of the assembily MessageLibrary
        /// </summary>
        public const string IpcNetVersion = "1.20.0.27";

        /// <summary>
        /// delivers the current version (revision) of the assembily ProcessModelLibrary
        /// </summary>
        public const string ProcessModelVersion = "1.20.0.27";

        /// <summary>
        /// delivers the current version (revision) of the assembily VirtDatabaseLibrary
        /// </summary>
        public const string VirtDatabaseVersion = "1.20.0.27";

        /// <summary>
        /// delivers the current version (revision) of the assembily MathParserLibrary
        /// </summary>
        public const string MathParserVersion = "1.20.0.27";

        /// <summary>
        /// Version of the signature library, in the same format as the other individual library
        /// versions. Like them, it currently matches DtmMasterVersion, so a release bump has to
        /// change this line too, or this library is stamped with the old number. Because these are
        /// const fields, the value is copied into every assembly that reads it when that assembly
        /// compiles. A library built before the change keeps the old string until it is rebuilt.
        /// Keep the four dot-separated numeric parts. Assembly version attributes accept no other
        /// form, and each part must stay within the range those attributes allow. A value such as
        /// "1.20.0" or "1.20.0.x" fails the build of any library that stamps it. The key file paths
        /// further down are relative, so they only resolve from a project folder five directory
        /// levels below the folder that holds the key file. Moving a project to a different depth
        /// breaks signing.
        /// </summary>
        public const string SignatureVersion = "1.20.0.27";

        /// <summary>
        /// delivers the current version (revision) of the assembily PresentationLibrary
        /// </summary>
        public const string PresentationVersion = "1.20.0.27";

        #endregion
        #region Individual Library Strong Names Keys

        /// <summary>
        /// reveals the key file (by relative path) for the strong name of the CoreLibrary
        /// </summary>
        public const string CoreKeyFile = @"..\..\..\..\..\MIDETRA_DTMMaster.snk";
        /// <summary>
        /// reveals the key file (by relative path) for the strong name of the EventLogLibrary
        /// </summary>
        public const string EventLogKeyFile = @"..\..\..\..\..\MIDETRA_DTMMaster.snk";
        /// <summary>
        /// reveals the key file (by relative path) for the strong name of the MessageLibrary
        /// </summary>
        public const string IpcNetKeyFile = @"..\..\..\..\..\MIDETRA_DTMMaster.snk";
        /// <summary>
        /// reveals the key file (by relative path) for the strong name of the ProcessModelLibrary
        /// </summary>
        public const string ProcessModelKeyFile = @"..\..\..\..\..\MIDETRA_DTMMaster.snk";
        /// <summary>
        /// reveals the key file (by relative path) for the strong name of the VirtDatabaseLibrary
        /// </summary>
        public const string VirtDatabaseKeyFile = @"..\..\..\..\..\MIDETRA_DTMMaster.snk";
        /// <summary>
        /// reveals the key file (by relative path) for the strong name of the ProcessMathParserLibrary
        /// </summary>
        public const string MathParserKeyFile = @"..\..\..\..\..\MIDETRA_DTMMaster.snk";
        /// <summary>
        /// reveals the key file (by relative path) for the strong name of the SignatureParserLibrary
        /// </summary>
        public const string SignatureKeyFile = @"..\..\..\..\..\MIDETRA_DTMMaster.snk";
        /// <summary>
        /// reveals the key file (by relative path) for the strong name of the PresentationLibrary
        /// </summary>
        public const string PresentationKeyFile = @"..\..\..\..\..\MIDETRA_DTMMaster.snk";

        #endregion
    }
}
