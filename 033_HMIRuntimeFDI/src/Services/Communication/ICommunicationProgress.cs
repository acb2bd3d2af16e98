namespace HMI.Runtime.FDI.Services.Communication
{
    /// <summary>
    /// Shows the frame's progress while a device transaction runs.
    /// </summary>
    public interface ICommunicationProgress
    {
        bool IsActive { get; set; }
    }
}
