/*
 * Base for a device operation against an FDI device model. It wraps each input argument and
 * collects the nodes whose descriptors are still default. Before the derived class does its own
 * work, it reads eleven attributes for each such node in one batched read and uses them to fill
 * the descriptors in. StartTransaction either runs that resolution on a background task or goes
 * straight to ContinueTransaction. If the read cannot run or throws, FinishTransaction is called
 * instead. Derived classes call NotifyTransactionFinished to raise TransactionFinished.
 */
using Fdi;
using Fdi.DataTypes;
using Fdi.DeviceAccess;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.FDI.Infrastructure;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using DataValue = Fdi.DataTypes.DataValue;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    internal abstract class FdiDeviceTransaction
    {
        /// <summary>
        /// Used only for the attribute read here; if it or its DeviceModel is null, resolution ends
        /// in FinishTransaction rather than ContinueTransaction.
        /// </summary>
        protected readonly IDeviceAccess FdiDeviceAccess;

        /// <summary>
        /// Passed to every NodeSpecifier built for the attribute read; defaults to true in the
        /// constructor.
        /// </summary>
        protected readonly bool UseOnline;

        /// <summary>
        /// Numeric codes that come back from the ATT_DATA_TYPE read; GetDataType maps them onto the
        /// Fdi DataType values.
        /// </summary>
        public enum NodeType
        {
            NULL            = 0, // INK_NULL
            INTEGER         = 2, // INK_INT8, INK_INT16, INK_INT32, INK_INT40
            UNSIGNED_INTEGER = 3, // INK_UINT8, INK_UINT16, INK_UINT32, INK_UINT40
            FLOAT           = 4, // INK_FLOAT32
            INDEX           = 8, // INK_INDEX16
            ASCII           = 9, // transmitted ASCII text, first character is mapped to item 1 (zero-byte terminated string)
            PACKED_ASCII    = 10, // text with 6 bit per character, max length 32 Bytes|chars, mapping to values as defined in the DDL
            DATE            = 13, // time in days since January 1 1900 starting at midnight
            TIME_VALUE      = 20  // 1/32000th of a second since midnight; transmitted value may not exceed day (864e5)
        }

        /// <summary>
        /// One wrapper per argument, in input order; stays empty when the constructor receives null
        /// arguments.
        /// </summary>
        protected readonly IList<TransactionArgument> TransactionArguments = new List<TransactionArgument>();

        /// <summary>
        /// Set to a fresh Guid for every instance in the constructor.
        /// </summary>
        public Guid Id { get; protected set; }

        /// <summary>
        /// Runs after a successful descriptor read or, when none was needed, directly from
        /// StartTransaction; in the first case it runs on a thread-pool thread.
        /// </summary>
        protected abstract void ContinueTransaction();

        /// <summary>
        /// Runs in place of ContinueTransaction when the descriptor read could not be made or
        /// threw.
        /// </summary>
        protected abstract void FinishTransaction();

        public event EventHandler<EventArgs> TransactionFinished;

        /// <summary>
        /// Prefixed to each node name to form the node path used in the attribute read.
        /// </summary>
        protected readonly string ParameterSetPrefix = "/ParameterSet/";

        #region Automatic resolution of missing node descriptors

        /// <summary>
        /// Order matters: CreateReadNodeIdentifiers and ProcessReadNodeIdentifiersResult both walk
        /// this list, and results are matched to nodes purely by position.
        /// </summary>
        private IList<FdiNode> FdiNodeDescriptors = new List<FdiNode>();

        #endregion

        /// <summary>
        /// Pairs an argument with its identifier; the constructor casts the IArgument to Argument,
        /// so any other implementation fails here.
        /// </summary>
        protected class TransactionArgument
        {
            private Argument argument;
            
            public ArgumentIdentifier Identifier { get; private set; }

            /// <summary>
            /// Starts at 1 for every wrapper.
            /// </summary>
            public int NumberOfSpecificers { get; set; }

            /// <summary>
            /// Read through from the wrapped argument on each access, not cached.
            /// </summary>
            public DataType FdiDataType
            {
                get { return argument.AsFdiArgument().DataType; }
            }

            public string ToDebugString()
            {
                return string.Format("communicationId: {0}, fdiDataType: {1}, value: {2}", Identifier.CommunicationId, FdiDataType, Identifier?.Data.Value);
            }

            public TransactionArgument(IArgument argument)
            {
                this.argument = (Argument)argument;

                Identifier = new ArgumentIdentifier(argument);

                NumberOfSpecificers = 1;
            }
        }

        protected FdiDeviceTransaction(IEnumerable<IArgument> arguments, IDeviceAccess fdiDeviceAccess, bool useOnline = true)
        {
            Id = Guid.NewGuid();

            FdiDeviceAccess = fdiDeviceAccess;
            UseOnline = useOnline;

            if (arguments != null)
            {
                foreach (var argument in arguments)
                {
                    TransactionArguments.Add(new TransactionArgument(argument));
                }
            }

            // Runs even when arguments is null, returning at once; each argument's FDI form is
            // cast to FdiNode here.
            CheckNodeDescriptors(arguments);
        }

        #region Managing transaction progress

        /// <summary>
        /// When descriptors are pending this returns before the transaction continues, because the
        /// read and ContinueTransaction run later on a task.
        /// </summary>
        public virtual void StartTransaction()
        {
            if (FdiNodeDescriptors.Count > 0)
            {
                ReadNodeIdentifiersAsync();
            }
            else
            {
                ContinueTransaction();
            }
        }
        
        protected void NotifyTransactionFinished()
        {
            TransactionFinished?.Invoke(this, EventArgs.Empty);
        }

        #endregion

        #region Automatic resolution of missing node descriptors

        /// <summary>
        /// Example: three arguments where only one node has IsDefault set gives one descriptor, so
        /// the later read asks for eleven attributes.
        /// </summary>
        private void CheckNodeDescriptors(IEnumerable<IArgument> inputArgs)
        {
            if (inputArgs == null) return;

            foreach (var arg in inputArgs)
            {
                FdiNode node = (FdiNode)((Argument)arg).AsFdiArgument();

                if (node.IsDefault) FdiNodeDescriptors.Add(node);
            }       
        }

        private bool NodeIdentifiersAreMissing(IEnumerable<IArgument> inputArgs)
        {
            bool missing = false;

            foreach (var arg in inputArgs)
            {
                FdiNode node = (FdiNode)((Argument)arg).AsFdiArgument();

                if (node.IsDefault) FdiNodeDescriptors.Add(node);
            }   

            return missing;
        }

        /// <summary>
        /// Blocks a thread-pool thread on BeginRead/EndRead; an exception from the read or from
        /// processing its results is swallowed and treated as a failed read.
        /// </summary>
        private void ReadNodeIdentifiersAsync()
        {
            Task.Run(() =>
                {
                    FdiList<ReadResult> readResults = null;

                    try
                    {
                        if (FdiDeviceAccess != null && FdiDeviceAccess.DeviceModel != null)
                        {
                            readResults = FdiDeviceAccess.DeviceModel.EndRead(FdiDeviceAccess.DeviceModel.BeginRead(CreateReadNodeIdentifiers(), false, 0u, null, null));
                            ProcessReadNodeIdentifiersResult(readResults);
                        }
                    }
                    catch (Exception)
                    {
                        readResults = null;
                    }

                    // Null here means device access or its model was missing, or an exception
                    // occurred.
                    if (readResults == null)
                    {
                        FinishTransaction();
                        return;
                    }

                    ContinueTransaction();
                }
                );
        }

        /// <summary>
        /// Emits eleven specifiers per node in a fixed attribute order; with two nodes, node 0 owns
        /// results 0 to 10 and node 1 owns 11 to 21.
        /// </summary>
        private FdiList<ReadSpecifier> CreateReadNodeIdentifiers()
        {
            FdiList<ReadSpecifier> readSpecifiers = new FdiList<ReadSpecifier>();

            foreach (FdiNode node in FdiNodeDescriptors)
            {
                NodeSpecifier nodeIdentifier = new NodeSpecifier(ParameterSetPrefix + node.Name, UseOnline);

                FdiList<ReadSpecifier> specifiers = new FdiList<ReadSpecifier>
                    {
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_ACCESS_RIGHTS),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_ARRAY_DIMENSIONS),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_DATA_TYPE),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_ENUM_VALUES),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_HELP),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_EU_RANGE),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_LABEL),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_LOCKED),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_NAME),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_USER_ACCESS_RIGHTS),
                        new ReadSpecifier (nodeIdentifier, AttributeType.ATT_VALUE_RANK),
                    };

                readSpecifiers.AddRange(specifiers);
            }

            return readSpecifiers;
        }

        /// <summary>
        /// Consumes the results with a running index in the same attribute order used to build the
        /// request, so the index advances by eleven per node.
        /// </summary>
        private void ProcessReadNodeIdentifiersResult(FdiList<ReadResult> readResults)
        {
            int index = 0;

            foreach (FdiNode node in FdiNodeDescriptors)
            {
                node.AccessRights = FdiDataConverter.ExtractValueAsEnum<AccessRight>      (readResults[index++]);
                node.ArrayDimensions = FdiDataConverter.ExtractValueArray<uint>                 (readResults[index++]);
                int dataType = (int)FdiDataConverter.ExtractValueAsEnum<DataType>              (readResults[index++]);
                node.EnumValues = FdiDataConverter.ExtractValueArray<EnumEntry>                 (readResults[index++]);
                node.Description = FdiDataConverter.ExtractValueAsString                         (readResults[index++]);
                node.EURange = FdiDataConverter.ExtractArray<DataValue>                      (readResults[index++]);
                node.Label = FdiDataConverter.ExtractValueAsString                               (readResults[index++]);
                node.LockedStatus = FdiDataConverter.ExtractValueAsStruct<bool>                 (readResults[index++]);
                node.Name = FdiDataConverter.ExtractValueAsString                                (readResults[index++]);
                node.UserAccessRights = FdiDataConverter.ExtractValueAsEnum<AccessRight>  (readResults[index++]);
                node.ValueRank = FdiDataConverter.ExtractValueAsInt                              (readResults[index++]);
                // Set after EnumValues because a NULL type code becomes EnumEntry only when enum
                // values were read.
                node.DataType = GetDataType(dataType, node.EnumValues);

                // A node leaves the default state only when the read returned a non-empty name.
                if (!string.IsNullOrEmpty(node.Name))
                {
                    node.IsDefault = false;
                }
            }
        }

        /// <summary>
        /// Maps a raw type code to an Fdi DataType: for example code 3 gives Integer, code 13 gives
        /// String, code 20 gives DateTime, and codes outside the enum give None.
        /// </summary>
        private Fdi.DataTypes.DataType GetDataType(int nodeDataType, EnumEntry[] enumValues)
        {
            Fdi.DataTypes.DataType dataType = DataType.None;

            switch ((NodeType)nodeDataType)
            {
                case NodeType.NULL:
                    // A NULL code with a non-null enum array is treated as an enumeration.
                    dataType = enumValues != null ? DataType.EnumEntry : Fdi.DataTypes.DataType.None;
                    break;

                case NodeType.INTEGER:
                    dataType = Fdi.DataTypes.DataType.Integer;
                    break;

                case NodeType.UNSIGNED_INTEGER:
                    dataType = Fdi.DataTypes.DataType.Integer;
                    break;

                case NodeType.FLOAT:
                    dataType = Fdi.DataTypes.DataType.Float;
                    break;

                case NodeType.INDEX:
                    dataType = Fdi.DataTypes.DataType.EnumEntry;
                    break;

                case NodeType.ASCII:
                    dataType = Fdi.DataTypes.DataType.String;
                    break;

                case NodeType.PACKED_ASCII:
                    dataType = Fdi.DataTypes.DataType.String;
                    break;

                case NodeType.DATE:
                    dataType = Fdi.DataTypes.DataType.String;
                    break;

                case NodeType.TIME_VALUE:
                    dataType = Fdi.DataTypes.DataType.DateTime;
                    break;

                default:
                    dataType = Fdi.DataTypes.DataType.None;
                    break;
            }

            return dataType;
        }

        #endregion
    }
}
