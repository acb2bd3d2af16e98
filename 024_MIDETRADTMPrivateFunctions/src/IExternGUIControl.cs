using System;
using System.Drawing;
using System.Windows.Forms;

namespace MIDETRA.DTM.PrivateFunctions
{
    /// <summary>
    /// A control that a private function hands to the DTM, which shows it and exchanges the function
    /// arguments with it.
    /// </summary>
    public interface IExternGUIControl
    {
        Control ExternControl { get; }
        bool Locked { get; set; }
        bool PerformResize { get; }

        /// <summary>
        /// Asks the control whether it may close; False keeps it open.
        /// </summary>
        bool Close();
        void SetLanguage(string a_strLanguage);
        void UpdateDataFromExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env);
        void UpdateDataToExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env);
        void OperationCompleted(AsyncOperationResult a_Result);
        Bitmap GetSnapshotBitmap();

        event UpdateDataEventHandler updateDataEvent;
        event OpenDTMFunctionNodeRequestedEventHandler OpenDTMFunctionNodeRequestedEvent;
        event ReadWriteRequestedEventHandler ReadWriteRequestedEvent;
    }

    /// <summary>
    /// The control changed argument values; the DTM takes them over through UpdateDataFromExternalControl.
    /// </summary>
    public delegate void UpdateDataEventHandler(object sender, EventArgs e);

    public delegate void OpenDTMFunctionNodeRequestedEventHandler(object sender, OpenDTMFunctionNodeRequestedEventArgs e);

    public delegate void ReadWriteRequestedEventHandler(object sender, EventArgs e);

    /// <summary>
    /// Asks the DTM to open the function with the given id, at the given node.
    /// </summary>
    public class OpenDTMFunctionNodeRequestedEventArgs : EventArgs
    {
        public OpenDTMFunctionNodeRequestedEventArgs(string functionId, string nodeId)
        {
            FunctionId = functionId;
            NodeId = nodeId;
        }

        public string FunctionId { get; }
        public string NodeId { get; }
    }

    /// <summary>
    /// The result of an asynchronous operation that the DTM reports to the control.
    /// </summary>
    public class AsyncOperationResult
    {
    }
}
