/*
 * Provides minimal IFunctionArgument and IAppEnvironment implementations for the private-function
 * tests. Arg holds a string value that can be changed, together with its flags, and reads numbers
 * in invariant culture. Env records each message box as "caption: message", returns whatever
 * Answer holds, and serves raw tables from a dictionary that the test fills. Its other members
 * return fixed values, defaults or null.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;
using LANTAVIA.Libraries.EventLog;
using MIDETRA.DTM.PrivateFunctions;

namespace ESK4.Tests
{
    /// <summary>A function argument: a value (numbers in invariant culture) with its flags.</summary>
    public class Arg : IFunctionArgument
    {
        /// <summary>
        /// The default value is empty unless one is given, and VerifyDevice compares the value
        /// against it.
        /// </summary>
        public Arg(string value, string defaultValue = "") { Value = value; DefaultValue = defaultValue; }
        public string Value { get; set; }
        /// <summary>
        /// The setter writes back through Value in invariant culture, so 3 and "3" round-trip.
        /// Reading text that is not an integer makes int.Parse throw FormatException.
        /// </summary>
        public int IntValue { get => int.Parse(Value, CultureInfo.InvariantCulture); set => Value = value.ToString(CultureInfo.InvariantCulture); }
        /// <summary>
        /// Reads "0.25" as 0.25 whatever the thread's culture is.
        /// </summary>
        public double DoubleValue => double.Parse(Value, CultureInfo.InvariantCulture);
        public string DefaultValue { get; }
        public string Name => "Device";
        public string ID => "";
        public string Unit => "";
        public string Edit => "";
        public string Conversion => "";
        public string CommunicationItem => "";
        public string[] RawDisplayList => new string[0];
        public TArgumentClass Class => TArgumentClass.edit;
        public TParameterFlags ParameterFlags { get; set; }
        /// <summary>
        /// The functions set these flags, and the tests read them back after each call.
        /// </summary>
        public TTreeItemFlags TreeItemFlags { get; set; }
    }

    /// <summary>The application environment: the DTM's folder and tables; messages are kept and answered with Answer.</summary>
    public class Env : IAppEnvironment
    {
        /// <summary>
        /// Messages are appended in the order they are shown, so Last() is the newest.
        /// </summary>
        public readonly List<string> Messages = new List<string>();
        public readonly Dictionary<string, string[,]> RawTables = new Dictionary<string, string[,]>();
        /// <summary>
        /// Defaults to OK, and a test sets it before any dialog it checks.
        /// </summary>
        public DialogResult Answer = DialogResult.OK;

        public DialogResult ShowMessage(string a_strMessage, string a_strCaption, MessageBoxButtons a_buttons, MessageBoxIcon a_Icon, MessageBoxDefaultButton a_defaultButton)
        {
            // The buttons, icon and default button are ignored; only the caption and text are
            // kept.
            Messages.Add(a_strCaption + ": " + a_strMessage);
            return Answer;
        }

        /// <summary>
        /// The dictionary indexer throws KeyNotFoundException for a table that the test did not
        /// add.
        /// </summary>
        public string[,] GetRawTable(string a_strTableName) => RawTables[a_strTableName];
        public string Language => "en";
        /// <summary>
        /// Points at the test run's own output folder.
        /// </summary>
        public string AppPath => AppDomain.CurrentDomain.BaseDirectory;
        public IEventLog EventLog => null;
        public ICommunication Communication => null;
        public IApplicationRemoteControl ApplicationRemoteControl => null;
        public TCurrentAction CurrentAction => TCurrentAction.actEDIT_DEVICE;
        public TOperationPhase OperationPhase => default(TOperationPhase);
        public int UserLevel => 0;
        public string SystemTag => "";
        public string VersionInformationName => "";
        public Assembly MainAssembly => null;
        public bool PrivateDialogEnabled => true;
        public string AppropriateGuiLabel => "";
        public string UserDataPath => "";
        public string AppDataPath => "";
        public CKeyEntryTable GetKeyEntryTable(string aTableName) => null;
        public string GetDictionaryText(string a_strKey) => null;
        /// <summary>
        /// Always returns the default it is given.
        /// </summary>
        public object GetConfigValue(string aKey, object aDefaultValue) => aDefaultValue;
        public IPropertyStore GetPropertyStore(string a_strName, bool a_bPersistent) => null;
        public object GetObjectFromToken(string a_strToken) => null;
        public void TraceMessage(string a_strMessage, TSeverity a_severity) { }
    }
}
