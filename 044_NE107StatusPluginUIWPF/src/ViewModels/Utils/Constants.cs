/*
 * Holds values shared by the status view models: a fixed width for the category label column, the
 * reference keys passed to the text table's GetText to fetch display text, and an enum naming the
 * status categories. Renaming a key changes which text the view models show.
 */
namespace NE107StatusPlugin.UI.WPF.ViewModels.Utils
{
    public static class Constants
    {
        /// <summary>
        /// CategoryViewModel.CategoryLabelWidth returns this unchanged, so every category row gets
        /// the same width.
        /// </summary>
        public const int CategoryColumnWidth = 30;

        #region Field - Text References

        /// <summary>
        /// StatusViewModel.SetLanguage reads the event description and measures keys below for its
        /// headlines.
        /// </summary>
        public static string TextRefMappingHeadline = "$NE107_LABEL_MAPPING_HEADLINE";
        public static string TextRefMappingGroups = "$NE107_LABEL_MAPPING_GROUPS";
        public static string TextRefMappingStatus = "$NE107_LABEL_MAPPING_STATUS";
        public static string TextRefMappingDescription = "$NE107_LABEL_MAPPING_DESC";
        public static string TextRefMappingMeasures = "$NE107_LABEL_MAPPING_MEAS";
        public static string TextRefGroupDescription = "$NE107_LABEL_GROUPDESC";
        public static string TextRefEventDescription = "$NE107_LABEL_EVENTDESC";
        public static string TextRefEventMeasures = "$NE107_LABEL_EVENTMEAS";
        public static string TextRefEventMask = "$NE107_LABEL_EVENTMASK";
        public static string TextRefEventMapFixed = "$NE107_LABEL_EVENTMASKFIXED";
        public static string TextRefReadFromDevice = "$NE107_LABEL_READFROMDEVICE";
        public static string TextRefDetailedInfo = "$NE107_LABEL_DETAILEDINFO";
        public static string TextRefCurrentStatus = "$NE107_LABEL_CURRENTSTATUS";

        /// <summary>
        /// StatusViewModel fetches this only when a raised event group has MappingFixed false.
        /// Otherwise it sets the hint to an empty string.
        /// </summary>
        public static string TextRefMappingHint = "$NE107_LABEL_MAPPINGHINT";

        public static string TextRefNotRead = "$NE107_STATE_NOT_READ";
        public static string TextRefReading = "$NE107_STATE_READING";
        public static string TextRefUpdated = "$NE107_STATE_UPDATED";
        public static string TextRefUploadFailed = "$NE107_STATE_UPLOADFAIL";
        public static string TextRefOffline = "$NE107_ERR_OFFLINE";

        public static string TextRefMoreStatus = "$NE107_LABEL_IDENT_MORESTATUS";
        public static string TextRefIdentOffline = "$NE107_LABEL_IDENT_STATOFFLINE";
        public static string TextRefIdentReading = "$NE107_LABEL_IDENT_STATREADING";
        public static string TextRefIdentFailed = "$NE107_LABEL_IDENT_STATFAILED";
        /// <summary>
        /// The InfoStatusViewModelBase constructor reads this key and TextRefIdentInactive once,
        /// for DeviceOKLabel and OfflineLabel.
        /// </summary>
        public static string TextRefIdentDeviceOk = "NE107StatusPlugin.DeviceOK";
        public static string TextRefIdentDisabled = "$NE107_LABEL_IDENT_DISABLED";
        /// <summary>
        /// SetOfflineState puts this text into StateLabel, including once at construction.
        /// </summary>
        public static string TextRefIdentUpdateBlock = "$NE107_LABEL_IDENT_UPDATEBLOCKED";
        public static string TextRefIdentInactive = "NE107StatusPlugin.Inactive";
        public static string TextRefIdentMeasurement = "$NE107_LABEL_IDENT_MEASUREMENT";

        public static string TextRefMappingReading = "$NE107_MAPPING_READING";
        public static string TextRefMappingRead = "$NE107_MAPPING_READ";
        public static string TextRefMappingWriting = "$NE107_MAPPING_WRITING";
        public static string TextRefMappingWritten = "$NE107_MAPPING_WRITTEN";
        public static string TextRefMappingDefault = "$NE107_MAPPING_DEFAULT";
        public static string TextRefMappingChanged = "$NE107_MAPPING_CHANGED";
        public static string TextRefMappingError = "$NE107_MAPPING_ERROR";

        #endregion

    }

    /// <summary>
    /// Possible categories
    /// </summary>
    public enum NE107StatusCategory
    {
        /// <summary>
        /// Members take the default values 0 to 4 in the order listed, so reordering them changes
        /// their numbers.
        /// </summary>
        Failure,
        FunctionCheck,
        OutOfSpec,
        MaintenanceRequired,
        Information
    }
}
