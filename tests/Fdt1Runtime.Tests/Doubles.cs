/*
 * Test doubles for the DTM side of the FDT1 runtime. They provide function arguments that carry a
 * value, a communication item and a display list, and an environment that records messages instead
 * of showing them. They also provide a device that answers reads and writes on the thread pool
 * from an in-memory item table, and a WinForms plug-in with its view. The environment hands the
 * device to the loader as its Communication, so the plug-in's reads and writes end in
 * Device.Values. The plug-in records Start and Closing so tests can check that the holder drove
 * its lifecycle.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using HMI.Core.Components;
using HMI.Core.Infrastructure.Interfaces;
using LANTAVIA.Libraries.EventLog;
using MIDETRA.DTM.PrivateFunctions;

namespace Fdt1Runtime.Tests
{
    /// <summary>
    /// A DTM function argument: a parameter with its value, communication item and display list
    /// ("code:text" entries).
    /// </summary>
    public class FunctionArgument : IFunctionArgument
    {
        /// <summary>
        /// The display list is stored as given; the constructor neither parses the "code:text"
        /// entries nor checks them.
        /// </summary>
        public FunctionArgument(string id, string value, string communicationItem = "", params string[] displayList)
        {
            ID = id;
            Value = value;
            CommunicationItem = communicationItem;
            RawDisplayList = displayList;
        }

        public string Name => ID;
        public string ID { get; }
        public string Value { get; set; }
        /// <summary>
        /// Each get parses Value again, so a non-numeric value throws FormatException on read; the
        /// setter writes the decimal text back into Value.
        /// </summary>
        public int IntValue { get => int.Parse(Value); set => Value = value.ToString(); }
        /// <summary>
        /// Parsed with the current culture, so "1.5" reads as 1.5 only where the decimal separator
        /// is a dot.
        /// </summary>
        public double DoubleValue => double.Parse(Value);
        public string DefaultValue => "";
        public string Unit => "";
        public string Edit => "";
        public string Conversion => "";
        public string CommunicationItem { get; }
        public string[] RawDisplayList { get; }
        public TArgumentClass Class => TArgumentClass.edit;
        public TParameterFlags ParameterFlags { get; set; }
        public TTreeItemFlags TreeItemFlags { get; set; }
    }

    /// <summary>
    /// The DTM's environment: English, a temporary data folder, and the messages it was asked to show.
    /// </summary>
    public class AppEnvironment : IAppEnvironment
    {
        /// <summary>
        /// ShowMessage appends "caption: message" here under a lock on the list itself, so readers
        /// from other threads should take the same lock.
        /// </summary>
        public readonly List<string> Messages = new List<string>();

        public AppEnvironment(ICommunication communication)
        {
            Communication = communication;
        }

        public ICommunication Communication { get; set; }
        public TCurrentAction CurrentAction { get; set; }
        /// <summary>
        /// A new hex GUID per instance gives each environment its own system tag; the remote tests
        /// build IPC channel and port names from it, so repeated runs don't collide.
        /// </summary>
        public string SystemTag { get; set; } = Guid.NewGuid().ToString("N");
        public string Language => "en";
        public string AppPath => AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>
        /// Computed once at construction; UserDataPath returns the same folder, and nothing here
        /// creates it.
        /// </summary>
        public string AppDataPath { get; } = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Fdt1Runtime.Tests");
        public string UserDataPath => AppDataPath;
        public string VersionInformationName => "1.0";
        public IEventLog EventLog => null;
        public IApplicationRemoteControl ApplicationRemoteControl => null;
        public TOperationPhase OperationPhase => default(TOperationPhase);
        public int UserLevel => 0;
        public Assembly MainAssembly => GetType().Assembly;
        public bool PrivateDialogEnabled => true;
        public string AppropriateGuiLabel => "";
        public CKeyEntryTable GetKeyEntryTable(string aTableName) => null;
        public string[,] GetRawTable(string a_strTableName) => new string[0, 0];
        /// <summary>
        /// Every dictionary lookup returns its key, so translated texts equal their keys.
        /// </summary>
        public string GetDictionaryText(string a_strKey) => a_strKey;
        public object GetConfigValue(string aKey, object aDefaultValue) => aDefaultValue;
        public IPropertyStore GetPropertyStore(string a_strName, bool a_bPersistent) => null;
        public object GetObjectFromToken(string a_strToken) => null;
        public void TraceMessage(string a_strMessage, TSeverity a_severity) { }

        public DialogResult ShowMessage(string a_strMessage, string a_strCaption, MessageBoxButtons a_buttons, MessageBoxIcon a_Icon, MessageBoxDefaultButton a_defaultButton)
        {
            lock (Messages)
            {
                Messages.Add(a_strCaption + ": " + a_strMessage);
            }
            // Always answers OK, so code waiting on a message box goes on without a user.
            return DialogResult.OK;
        }
    }

    /// <summary>
    /// Stands for the device behind the DTM's communication: it answers reads and writes of the
    /// items it holds from another thread, and an unknown item with the error event. It counts
    /// the requests that are open at the same time.
    /// </summary>
    public class Device : ICommunication
    {
        /// <summary>
        /// The item-to-value table the device answers from; it is concurrent because answers read
        /// and write it on pool threads while tests change values on their own thread.
        /// </summary>
        public readonly ConcurrentDictionary<string, string> Values = new ConcurrentDictionary<string, string>();
        /// <summary>
        /// Opened and Closed count connection calls. MostOpenRequests is the peak number of
        /// requests that were queued but not yet taken off the count by their worker, so a value of
        /// 1 means no two requests overlapped.
        /// </summary>
        public int Opened, Closed, MostOpenRequests;
        private int openRequests;

        public TDeviceConnectionStatus DeviceCommunicationStatus { get; set; } = TDeviceConnectionStatus.CMNSTATUS_ACTIVE;

        public event ReadAsyncEventHandler ReadAsyncEvent;
        public event WriteAsyncEventHandler WriteAsyncEvent;
        public event ErrorAsyncEventHandler ErrorAsyncEvent;

        /// <summary>
        /// Counts the call and always reports success; the validate type is ignored.
        /// </summary>
        public bool openConnection(TValidateType aValidateType) { Opened++; return true; }
        public void closeConnection() { Closed++; }
        public void abortAllAsync() { }
        /// <summary>
        /// A single write goes through the group path, so it counts as one request and is answered
        /// like a group of one.
        /// </summary>
        public void writeAsync(string aItem, string aValue) => writeAsyncGroup(new[] { aItem }, new[] { aValue });

        public void readAsyncGroup(string[] aItems)
        {
            // The value is looked up on the worker thread only after Answer has found the key;
            // raising the event with no handler attached throws NullReferenceException.
            Answer(aItems, item => ReadAsyncEvent(new ItemEventArgs(item, Values[item])));
        }

        public void writeAsyncGroup(string[] aItems, string[] aValues)
        {
            Answer(aItems, item =>
            {
                // Each value is matched to its item by position; for a duplicated item, IndexOf
                // finds the first position, so both writes store the first value.
                Values[item] = aValues[Array.IndexOf(aItems, item)];
                WriteAsyncEvent(new ItemEventArgs(item, null));
            });
        }

        private void Answer(string[] items, Action<string> answer)
        {
            // Increment returns the new count, so with one request still waiting a second call
            // raises the peak to 2.
            MostOpenRequests = Math.Max(MostOpenRequests, Interlocked.Increment(ref openRequests));
            ThreadPool.QueueUserWorkItem(state =>
            {
                // The short delay makes the answer arrive later on another thread, which gives
                // overlapping requests a window in which the count shows them.
                Thread.Sleep(5);
                // The request stops counting before its items are answered, so a caller that sends
                // the next request from inside the answer callback does not raise the peak.
                Interlocked.Decrement(ref openRequests);
                foreach (string item in items)
                {
                    // Items are answered in order. The first unknown item raises the error event,
                    // and the rest of the group gets no answer at all.
                    if (Values.ContainsKey(item))
                    {
                        answer(item);
                    }
                    else
                    {
                        ErrorAsyncEvent(new ItemEventArgs(item, null));
                        return;
                    }
                }
            });
        }

        /// <summary>
        /// Shared by read, write and error events; the response code is always empty and classed
        /// OK, so only item and value vary.
        /// </summary>
        private class ItemEventArgs : IReadItemEventArgs
        {
            public ItemEventArgs(string item, string value)
            {
                Item = item;
                Value = value;
            }

            public string Item { get; }
            public string Value { get; }
            public byte[] ResponseCode => new byte[0];
            public TResponseCodeClass ResponseCodeClass => TResponseCodeClass.rcClassOk;
            public string ResponseCodeText => "";
        }
    }

    /// <summary>
    /// A WinForms plug-in as the loader finds it by name; it keeps its context.
    /// </summary>
    public class TestPlugin : UIPluginBase
    {
        /// <summary>
        /// Created with the plug-in, so the holder has a control to host and a test can look for it
        /// among the holder's controls.
        /// </summary>
        public readonly TestPluginView View = new TestPluginView();
        public bool Started, Closed;

        public override IPluginView PluginView => View;
        /// <summary>
        /// Exposes the protected context the loader passed in, so tests can reach its arguments,
        /// device access and navigation.
        /// </summary>
        public IContext Context => PluginContext;
        protected override bool OnInitialize() => true;
        public override void Start() { Started = true; }
        /// <summary>
        /// Records the close and allows it, which lets the holder's Close return true.
        /// </summary>
        protected override bool OnClosing() { Closed = true; return true; }
    }

    public class TestPluginView : UserControl, IPluginView
    {
        public bool IsEnabled { get; set; }
    }
}
