namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the text table reload event
    /// </summary>
    public delegate void LanguageChangedHandler();
}
