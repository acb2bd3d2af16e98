using System.Reflection;
using System.Windows.Forms;
using LANTAVIA.Libraries.EventLog;

namespace MIDETRA.DTM.PrivateFunctions
{
    /// <summary>
    /// What the DTM offers a private function: language, user, device communication, database and messages.
    /// </summary>
    public interface IAppEnvironment
    {
        IEventLog EventLog { get; }
        ICommunication Communication { get; }
        IApplicationRemoteControl ApplicationRemoteControl { get; }
        TCurrentAction CurrentAction { get; }
        TOperationPhase OperationPhase { get; }
        string Language { get; }
        int UserLevel { get; }
        string SystemTag { get; }
        string VersionInformationName { get; }
        Assembly MainAssembly { get; }
        bool PrivateDialogEnabled { get; }
        string AppropriateGuiLabel { get; }
        string AppPath { get; }
        string UserDataPath { get; }

        CKeyEntryTable GetKeyEntryTable(string aTableName);

        /// <summary>
        /// A database table as text; row 0 holds the column names.
        /// </summary>
        string[,] GetRawTable(string a_strTableName);
        string GetDictionaryText(string a_strKey);
        object GetConfigValue(string aKey, object aDefaultValue);
        IPropertyStore GetPropertyStore(string a_strName, bool a_bPersistent);
        object GetObjectFromToken(string a_strToken);
        DialogResult ShowMessage(string a_strMessage, string a_strCaption, MessageBoxButtons a_buttons, MessageBoxIcon a_Icon, MessageBoxDefaultButton a_defaultButton);
        void TraceMessage(string a_strMessage, TSeverity a_severity);
    }

    public interface IPropertyStore
    {
    }

    public interface IApplicationRemoteControl
    {
    }

    /// <summary>
    /// A table of keyed entries of the DTM database.
    /// </summary>
    public class CKeyEntryTable
    {
    }

    /// <summary>
    /// What the frame application is doing with the DTM while the function runs.
    /// </summary>
    public enum TCurrentAction
    {
        actEDIT_DEVICE,
        TESTONLINE_ENTITIES_INSERT
    }

    public enum TOperationPhase
    {
    }

    public enum TSeverity
    {
        TrcOff,
        TrcLow,
        TrcMedium,
        TrcHigh,
        TrcError
    }
}
