/*
 * Turns the callback-based read, write and staged-write calls of IDeviceCommunication into tasks.
 * Each method creates a TaskCompletionSource and passes a callback that completes it with the
 * reported RequestStatus. The task is returned at once and finishes only when that callback runs.
 * The read variant first copies successful results back into the passed arguments, so the caller
 * can read Value and Unit from the same array after awaiting.
 */
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using System.Threading.Tasks;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using System.Linq;

namespace Communication.Extensions
{
    public static class DeviceCommunicationExtensions
    {
        public static Task<RequestStatus> ReadAsync (this IDeviceCommunication devCom, IArgument[] arguments, int maxAge = -1, string pluginId = null)
        {
            var tcs = new TaskCompletionSource<RequestStatus> ();
            devCom.ReadAsync (arguments, delegate (System.Collections.Generic.IEnumerable<ArgumentResult> results, RequestStatus status) 
                              {
                                    // On any status other than Success the arguments are left
                                    // untouched and only the status is returned.
                                    if (status == RequestStatus.Success)
                                    {
                                        foreach (ArgumentResult argumentReadResult in results)
                                        {
                                            // Results are matched by CommunicationId. If several
                                            // arguments share an id, only the first is updated,
                                            // and a result with no matching argument is ignored.
                                            // Each result scans the whole array.
                                            IArgument argument = arguments.Where (arg => arg.CommunicationId == argumentReadResult.CommunicationId).FirstOrDefault ();
                                            // An invalid result keeps the argument's previous
                                            // value.
                                            if (null != argument && argumentReadResult.IsValid)
                                            {
                                                argument.Value = argumentReadResult.Data.Value.ToString ();
                                                // A null unit keeps the previous Unit instead of
                                                // clearing it.
                                                if (null != argumentReadResult.Data.Unit)
                                                {
                                                    argument.Unit = argumentReadResult.Data.Unit.ToString ();
                                                }
                                            }
                                        }
                                    }
                                    // SetResult throws if the task is already completed, so a
                                    // repeated callback call is ignored and the first status wins.
                                    if (!tcs.Task.IsCompleted)
                                    {
                                        tcs.SetResult (status);
                                    }
                              }, maxAge, pluginId);
            return tcs.Task;
        }

        public static Task<RequestStatus> WriteAsync (this IDeviceCommunication devCom, IArgument [] arguments, string pluginId)
        {
            var tcs = new TaskCompletionSource<RequestStatus> ();
            devCom.WriteAsync (arguments, delegate (System.Collections.Generic.IEnumerable<ArgumentResult> results, RequestStatus status)
                                          {
                                              // The results are discarded and only the status
                                              // reaches the caller, with the same first-call-wins
                                              // guard as the read.
                                              if (!tcs.Task.IsCompleted)
                                              {
                                                  tcs.SetResult (status);
                                              }
                                          }, pluginId);
            return tcs.Task;
        }

        public static Task<RequestStatus> StageWriteAsync (this IDeviceCommunication devCom, IArgument [] arguments, string pluginId, StagingOptions stagingOptions)
        {
            var tcs = new TaskCompletionSource<RequestStatus> ();
            devCom.StageWrite (arguments, delegate (System.Collections.Generic.IEnumerable<ArgumentResult> results, RequestStatus status)
                                          {
                                              if (!tcs.Task.IsCompleted)
                                              {
                                                  tcs.SetResult (status);
                                              }
                                          }, pluginId, stagingOptions);
            return tcs.Task;
        }
    }
}
