namespace NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus
{
    /// <summary>
    /// Common shape for items that show a name and description.
    /// </summary>
    public interface IEventItem
    {
        #region Template properties

        /// <summary> Gets the name of the event item.</summary>
        string Name { get; }

        /// <summary> Gets the description of the event item</summary>
        string Description { get; }
        
        #endregion
    }
}
