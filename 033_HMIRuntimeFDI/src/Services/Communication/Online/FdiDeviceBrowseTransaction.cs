/*
 * Builds a tree of the device data model by browsing one node at a time on a background task. It
 * starts from five fixed root menu nodes. Each browse result becomes a child of the current node,
 * and FindNextNode then picks the next node to browse. With browseAll set, the walk goes
 * depth-first into every child; otherwise only the direct children of each root menu are fetched.
 * When no node is left, the filled root list goes to the completion callback and the transaction
 * reports itself finished.
 */
using Fdi.DeviceAccess;
using Fdi;
using HMI.Core.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    internal class FdiDeviceBrowseTransaction : FdiDeviceTransaction
    {
        private FdiList<Fdi.DeviceAccess.BrowseResult> _browseResults;
        private IFdiDataModelNode _currentNode;
        private readonly bool _browseAll;
        public BrowseRequestCompleted OperationCompletedCallback { get; private set; }
        /// <summary>
        /// Top level of the tree; the root entries have no Parent, which is how FindNextNode tells
        /// them apart from browsed nodes.
        /// </summary>
        private IList<IFdiDataModelNode> _browsedDataModel = new List<IFdiDataModelNode>();
        public FdiDeviceBrowseTransaction(Fdi.DeviceAccess.IDeviceAccess fdiDeviceAccess,
            BrowseRequestCompleted operationCompletedCallback, bool browseAll = false)
          : base(null, fdiDeviceAccess, true)
        {
            _browseAll = browseAll;
            _browseResults = new FdiList<Fdi.DeviceAccess.BrowseResult>();
            OperationCompletedCallback = operationCompletedCallback;
            _browsedDataModel.Add(new FdiDataModelNode(@"/device_root_menu", @"Device Root menu", @"Device Root menu"));
            _browsedDataModel.Add(new FdiDataModelNode(@"/diagnostic_root_menu", @"Diagnostic Root menu", @"Diagnostic Root menu"));
            _browsedDataModel.Add(new FdiDataModelNode(@"/maintenance_root_menu", @"Maintenance Root menu", @"Maintenance Root menu"));
            _browsedDataModel.Add(new FdiDataModelNode(@"/process_variables_root_menu", @"Process Variables Root menu", @"Process Variables Root menu"));
            _browsedDataModel.Add(new FdiDataModelNode(@"/offline_root_menu", @"Offline Root menu", @"Offline Root menu"));
        }

        /// <summary>
        /// Replaces the base start, so the walk always begins at the first root menu, and
        /// ContinueTransaction has nothing left to do.
        /// </summary>
        public override void StartTransaction()
        {
            _currentNode = _browsedDataModel[0];
            BrowseNodeAsync(_currentNode);
        }

        protected override void ContinueTransaction()
        {
            return;
        }

        protected override void FinishTransaction()
        {
            OperationCompletedCallback.Invoke(_browsedDataModel, true);
            NotifyTransactionFinished();
        }

        /// <summary>
        /// The parameter hides the field of the same name, so the task browses the node that was
        /// passed in.
        /// </summary>
        private void BrowseNodeAsync(IFdiDataModelNode _currentNode)
        {
            System.Threading.Tasks.Task.Run(() =>
            {
                try
                {
                    if (FdiDeviceAccess != null && FdiDeviceAccess.DeviceModel != null)
                    {
                        // Begin and End are called back to back inside the task, so the caller's
                        // thread is not blocked while the device answers.
                        _browseResults = FdiDeviceAccess.DeviceModel.EndBrowse(
                            FdiDeviceAccess.DeviceModel.BeginBrowse(
                                new NodeSpecifier(_currentNode.NodePath, UseOnline)));
                    }
                }
                catch (Exception)
                {
                    // A failed browse is treated like a node without children, so the walk goes on
                    // instead of stopping.
                    _browseResults = null;
                }
                finally
                {
                    // Runs after both success and failure, so each browse always leads either to
                    // the next browse or to the final callback.
                    FinishTransaction(_browseAll);
                }
            });
        }

        private void FinishTransaction(bool browseAll)
        {
            if (browseAll)
            {
                ProcessBrowseResults(_browseResults, true);
            }
            else
            {
                ProcessBrowseResults(_browseResults, false);
            }
        }

        /// <summary>
        /// Each call either starts one more background browse or ends the transaction, which keeps
        /// exactly one browse outstanding at a time.
        /// </summary>
        private void ProcessBrowseResults(FdiList<Fdi.DeviceAccess.BrowseResult> results, bool browseAllTheWayDown)
        {
            if (browseAllTheWayDown)
            {
                if (results == null || results.Count == 0)
                {
                    FindNextNode(ref _currentNode);
                }
                else
                {
                    foreach (Fdi.DeviceAccess.BrowseResult browseResult in results)
                    {
                        _currentNode.SubNodes.Add(
                            new FdiDataModelNode(browseResult) { Parent = _currentNode });
                    }
                    // The list has at least one entry here, so descending into the first new child
                    // is safe; its siblings are reached later through FindNextNode.
                    _currentNode = _currentNode.SubNodes[0];
                }
            }
            else
            {
                if (results != null)
                {
                    // only add first level of nodes
                    foreach (Fdi.DeviceAccess.BrowseResult browseResult in results)
                    {
                        _currentNode.SubNodes.Add(
                            new FdiDataModelNode(browseResult) { Parent = _currentNode });
                    }
                }
                // Moving on right away, without descending into the new children, is what limits
                // this mode to one level under each root menu.
                FindNextNode(ref _currentNode);
            }

            if (_currentNode != null)
            {
                BrowseNodeAsync(_currentNode);
            }
            else
            {
                // Calls the parameterless override, which hands the tree to the callback and
                // notifies the handler.
                FinishTransaction();
            }
        }

        private void FindNextNode(ref IFdiDataModelNode childNode)
        {
            if (childNode.Parent == null)
            {
                // this is one of the menu root node

                // if this is already the last menu root node -> we are done with browsing
                if (childNode == _browsedDataModel[_browsedDataModel.Count-1])
                {
                    childNode = null;
                    return;
                }

                // take next root menu as the current node
                var currentIndex = _browsedDataModel.IndexOf(_currentNode);
                childNode = _browsedDataModel[currentIndex + 1];
            }
            else
            {
                // otherwise -> find a sub node that has not been browsed yet!
                int currentIndex = childNode.Parent.SubNodes.IndexOf(childNode);
                // Example: a node at index 1 of three siblings moves to index 2. If the node is at
                // index 2, the walk climbs to the parent and repeats the search from there.
                if (currentIndex == childNode.Parent.SubNodes.Count - 1)
                {
                    // current node was the last sub node -> go back up one level
                    childNode = childNode.Parent;
                    FindNextNode(ref childNode);
                }
                else
                {
                    // take this sibling for browsing ...
                    childNode = childNode.Parent.SubNodes[currentIndex + 1];
                }
            }
        }
    }
}
