namespace HMI.Core.Infrastructure.DeviceAccess
{
    /// <summary>
    /// Specifies staging options.
    /// </summary>
    public class StagingOptions
    {
        /// <summary>
        /// Gets or sets staging identifier.
        /// </summary>
        public string StageId { get; set; } = "";

        /// <summary>
        /// Gets whether staging options is valid.
        /// </summary>
        public bool Valid
        {
            get
            {
                // Both null and the default empty StageId count as invalid.
                return !string.IsNullOrEmpty(this.StageId);
            }
        }

        /// <summary>
        /// Gets or sets whether to remove other staged transactions.
        /// </summary>
        public bool PurgeStaged { get; set; }
    }
}
