// Stand-in for an FDI frame and its device model (a host program and a device, not rebuilt): the frame activates the
// UIP of an assembly, keeps its trace lines and shows progress as a number; the device model answers the Begin/End
// read, write, browse, lock and subscribe calls from nodes and attributes held in memory (one node store serves both
// the online and the offline view). Started (Fdi.exe), the frame shows 033's UIP online in a window.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using Fdi.DataTypes;
using Fdi.DeviceAccess;
using Fdi.Dtm.Ui;
using Fdi.Frame.Ui;

namespace Fdi.Frame.Host
{
    public class Frame : IFrame, ITrace, IFrameUi, IProgressUi
    {
        public Frame()
        {
            TraceLines = new List<string>();
        }

        public ITrace Trace => this;

        public IFrameUi FrameUi => this;

        public List<string> TraceLines { get; private set; }

        /// <summary>The percentage of the progress on show, or null when none is.</summary>
        public int? Progress { get; private set; }

        /// <summary>Activates the UIP of 033 (ConfigUip) on a device and shows it.</summary>
        [STAThread]
        public static void Main()
        {
            Show(new Frame().ActivateUip(Assembly.Load("HMI.Runtime.FDI"), new Device(), Context.Online));
        }

        private static void Show(IDtmUiFunction uip)
        {
            new System.Windows.Application().Run(new System.Windows.Window { Title = "FDI Frame", Content = uip });
        }

        /// <summary>Creates the concrete UIP activation class of the assembly and hands it the device.</summary>
        public IDtmUiFunction ActivateUip(Assembly uipAssembly, IDeviceAccess deviceAccess, Context context)
        {
            Type uipType = uipAssembly.GetTypes().First(t => !t.IsAbstract && t.IsDefined(typeof(UIPActivationClassAttribute), true));
            var uip = (IDtmUiFunction)Activator.CreateInstance(uipType);
            uip.Init(deviceAccess, this, () => uip.EndClose(uip.BeginClose(null, null, null)), context, RegionInfo.CurrentRegion, CultureInfo.CurrentUICulture);
            return uip;
        }

        /// <summary>
        /// The source argument is dropped, so each stored trace line is only the event type and the
        /// message, such as "Error: text".
        /// </summary>
        public void TraceEvent(TraceEventTypes eventType, string source, string message)
        {
            lock (TraceLines)
            {
                TraceLines.Add(eventType + ": " + message);
            }
        }

        /// <summary>
        /// The title and the cancel handler are ignored: nothing is drawn, and the handler is never
        /// raised, so a UIP cannot be cancelled from this stub. A real frame shows a progress
        /// display that the user can cancel.
        /// </summary>
        public IProgressUi ShowProgress(string title, CancelEventHandler cancel)
        {
            Progress = 0;
            return this;
        }

        public void UpdateProgress(ProgressInfo progress)
        {
            Progress = progress.Percent;
        }

        public void EndProgress(ProgressInfo progress)
        {
            Progress = null;
        }
    }

    public class Device : IDeviceAccess, IDeviceModel, IAccessControl
    {
        private readonly Dictionary<string, Dictionary<AttributeType, object>> nodes = new Dictionary<string, Dictionary<AttributeType, object>>();
        private readonly HashSet<string> locks = new HashSet<string>();
        private readonly Dictionary<SubscriptionId, Subscription> subscriptions = new Dictionary<SubscriptionId, Subscription>();

        private class Subscription
        {
            public DataChangeCallback DataChanged;
            public readonly List<MonitoredItemSpecifier> Items = new List<MonitoredItemSpecifier>();
        }

        public IDeviceModel DeviceModel => this;

        public IAccessControl AccessControl => this;

        /// <summary>Creates the node when it is new; a new Value is reported to the subscriptions that watch it.</summary>
        public void SetAttribute(string nodePath, AttributeType attribute, object value)
        {
            lock (nodes)
            {
                if (!nodes.ContainsKey(nodePath))
                {
                    nodes.Add(nodePath, new Dictionary<AttributeType, object>());
                }
                nodes[nodePath][attribute] = value;
            }
            if (attribute == AttributeType.Value)
            {
                Notify(nodePath, value);
            }
        }

        /// <summary>The attribute's value, or null when the node or the attribute does not exist.</summary>
        public object GetAttribute(string nodePath, AttributeType attribute)
        {
            lock (nodes)
            {
                object value;
                return nodes.TryGetValue(nodePath, out var node) && node.TryGetValue(attribute, out value) ? value : null;
            }
        }

        /// <summary>
        /// The maxAge argument is ignored, and every read comes from the in-memory node store. A
        /// device model given maxAge 0 fetches the value from the device instead.
        /// </summary>
        public IAsyncResult BeginRead(FdiList<ReadSpecifier> specifiers, bool reserved, uint maxAge, AsyncCallback callback = null, object asyncState = null)
        {
            return Begin(() => new FdiList<ReadResult>(specifiers.Select(Read).ToArray()), callback, asyncState);
        }

        public FdiList<ReadResult> EndRead(IAsyncResult result) => End<FdiList<ReadResult>>(result);

        public IAsyncResult BeginWrite(FdiList<WriteSpecifier> specifiers, bool reserved, AsyncCallback callback = null, object asyncState = null)
        {
            return Begin(() => new FdiList<WriteResult>(specifiers.Select(Write).ToArray()), callback, asyncState);
        }

        public FdiList<WriteResult> EndWrite(IAsyncResult result) => End<FdiList<WriteResult>>(result);

        /// <summary>The direct children of the node, in the order they were created.</summary>
        public IAsyncResult BeginBrowse(NodeSpecifier node, AsyncCallback callback = null, object asyncState = null)
        {
            return Begin(() =>
            {
                lock (nodes)
                {
                    var children = nodes.Keys.Where(p => p.StartsWith(node.NodePath + "/") && p.IndexOf('/', node.NodePath.Length + 1) < 0);
                    return new FdiList<BrowseResult>(children.Select(p => new BrowseResult(p,
                        (string)GetAttribute(p, AttributeType.ATT_NAME) ?? p.Substring(p.LastIndexOf('/') + 1),
                        (string)GetAttribute(p, AttributeType.ATT_LABEL))).ToArray());
                }
            }, callback, asyncState);
        }

        public FdiList<BrowseResult> EndBrowse(IAsyncResult result) => End<FdiList<BrowseResult>>(result);

        public IAsyncResult BeginInitLock(NodeSpecifier node, object lockOwner, AsyncCallback callback, object asyncState)
        {
            return Begin(() =>
            {
                lock (locks)
                {
                    if (!Exists(node.NodePath) || !locks.Add(node.NodePath))
                    {
                        throw new InvalidOperationException("The node " + node.NodePath + " cannot be locked.");
                    }
                }
                return true;
            }, callback, asyncState);
        }

        public void EndInitLock(IAsyncResult result) => End<bool>(result);

        public IAsyncResult BeginExitLock(NodeSpecifier node, AsyncCallback callback, object asyncState)
        {
            return Begin(() =>
            {
                lock (locks)
                {
                    if (!locks.Remove(node.NodePath))
                    {
                        throw new InvalidOperationException("The node " + node.NodePath + " is not locked.");
                    }
                }
                return true;
            }, callback, asyncState);
        }

        public void EndExitLock(IAsyncResult result) => End<bool>(result);

        /// <summary>
        /// The publishingInterval argument is ignored. SetAttribute reports each Value change at
        /// once, with one callback per change, instead of collecting changes and sending them once
        /// per interval.
        /// </summary>
        public IAsyncResult BeginCreateSubscription(uint publishingInterval, DataChangeCallback dataChanged, AsyncCallback callback = null, object asyncState = null)
        {
            return Begin(() =>
            {
                var id = new SubscriptionId();
                lock (subscriptions)
                {
                    subscriptions.Add(id, new Subscription { DataChanged = dataChanged });
                }
                return id;
            }, callback, asyncState);
        }

        public SubscriptionId EndCreateSubscription(IAsyncResult result) => End<SubscriptionId>(result);

        /// <summary>Each new item reports the value it has now; later changes follow.</summary>
        public IAsyncResult BeginSubscribe(SubscriptionId subscriptionId, FdiList<MonitoredItemSpecifier> items, AsyncCallback callback = null, object asyncState = null)
        {
            return Begin(() =>
            {
                Subscription subscription;
                lock (subscriptions)
                {
                    subscription = subscriptions[subscriptionId];
                    subscription.Items.AddRange(items);
                }
                subscription.DataChanged(subscriptionId, new FdiList<ChangeNotificationData>(items.Select(Notification).ToArray()));
                return true;
            }, callback, asyncState);
        }

        public void EndSubscribe(IAsyncResult result) => End<bool>(result);

        public IAsyncResult BeginDeleteSubscription(SubscriptionId subscriptionId, AsyncCallback callback = null, object asyncState = null)
        {
            return Begin(() =>
            {
                lock (subscriptions)
                {
                    return subscriptions.Remove(subscriptionId);
                }
            }, callback, asyncState);
        }

        public void EndDeleteSubscription(IAsyncResult result) => End<bool>(result);

        private bool Exists(string nodePath)
        {
            lock (nodes)
            {
                return nodes.ContainsKey(nodePath);
            }
        }

        private ReadResult Read(ReadSpecifier specifier)
        {
            object value = GetAttribute(specifier.Node.NodePath, specifier.Attribute);
            return value == null
                ? new ReadResult(null, StatusCode.Bad, Error("The node " + specifier.Node.NodePath + " has no " + specifier.Attribute + "."))
                : new ReadResult(new DataValue(value), StatusCode.Initialized);
        }

        private WriteResult Write(WriteSpecifier specifier)
        {
            if (GetAttribute(specifier.Node.NodePath, AttributeType.Value) == null)
            {
                return new WriteResult(StatusCode.Bad, Error("The node " + specifier.Node.NodePath + " has no value."));
            }
            SetAttribute(specifier.Node.NodePath, AttributeType.Value, specifier.Value.Value);
            return new WriteResult(StatusCode.Initialized);
        }

        private ChangeNotificationData Notification(MonitoredItemSpecifier item)
        {
            ReadResult read = Read(new ReadSpecifier(item.Node, item.Attribute));
            return new ChangeNotificationData(item.ClientHandle, read.Value, read.StatusCode, read.InnerErrorInfo);
        }

        private void Notify(string nodePath, object value)
        {
            var watching = new List<KeyValuePair<SubscriptionId, Subscription>>();
            lock (subscriptions)
            {
                foreach (var subscription in subscriptions)
                {
                    var items = subscription.Value.Items.Where(i => i.Node.NodePath == nodePath && i.Attribute == AttributeType.Value).ToList();
                    if (items.Count > 0)
                    {
                        var watcher = new Subscription { DataChanged = subscription.Value.DataChanged };
                        watcher.Items.AddRange(items);
                        watching.Add(new KeyValuePair<SubscriptionId, Subscription>(subscription.Key, watcher));
                    }
                }
            }
            foreach (var subscription in watching)
            {
                subscription.Value.DataChanged(subscription.Key, new FdiList<ChangeNotificationData>(subscription.Value.Items.Select(Notification).ToArray()));
            }
        }

        private static InnerErrorInfo Error(string text)
        {
            return new InnerErrorInfo(new LocalizedText(text, "en-US"));
        }

        private static IAsyncResult Begin<T>(Func<T> work, AsyncCallback callback, object asyncState)
        {
            var task = new Task<T>(state => work(), asyncState);
            if (callback != null)
            {
                task.ContinueWith(t => callback(t));
            }
            task.Start();
            return task;
        }

        /// <summary>Waits for the operation and throws what it threw.</summary>
        private static T End<T>(IAsyncResult result)
        {
            return ((Task<T>)result).GetAwaiter().GetResult();
        }
    }
}
