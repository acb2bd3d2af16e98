using System;
using System.Threading;
using System.Reflection;

using System.Runtime.Remoting;
using HMI.Core;

namespace HMI.Runtime.Utils
{
    /// <summary>
    /// Wraps calls to remote or external components. Cast, remoting and invocation failures are
    /// retried up to MaxRetry times. Any other exception ends the call at once.
    /// </summary>
    public static class SafeCall
    {
        #region Constants

        /// <summary>
        /// This is the total number of attempts, not extra retries: 10 failing calls end the loop.
        /// </summary>
        private static int MaxRetry = 10;

        #endregion


        #region Public Interface

        public delegate void SafeAction();

        /// <summary>
        /// Makes a call to external module, catches specific errors and handles gracefully + logs. Retries in a loop until MaxRetry exceeded.
        /// </summary>
        /// <param name="callback">Action to be called</param>
        /// <param name="callbackName">For log purposes (optional)</param>
        /// <param name="errorMessage">For log purposes (optional)</param>
        /// <returns>Returns true if the call succeeds. False otherwise.</returns>
        public static bool Execute(SafeAction callback, string callbackName = "", string errorMessage = "")
        {
            bool result = false;
            int numberOfRetries = 0;

            while (numberOfRetries < MaxRetry)
            {
                try
                {
                    // The callback may be called several times, so it must be safe to repeat after
                    // a partial failure.
                    callback();
                    result = true;

                    break;
                }
                catch (Exception ex)
                {
                    // Only these three types are treated as transient. Retries run back to back
                    // with no delay between them.
                    if ((ex is InvalidCastException) || (ex is RemotingException)
                        || (ex is TargetInvocationException))
                    {
                        ++numberOfRetries;

                        Logger.Debug(string.Format("SafeCall:Execute ({0}) - Failed | RetryCount:{1} ", callbackName, numberOfRetries) + ex.Message);
                        continue;
                    }
                    else
                    {
                        // A ThreadAbortException is still re-raised by the runtime at the end of
                        // the catch block, so it leaves the method rather than returning false.
                        if (ex is ThreadAbortException)
                        {
                            Logger.Debug(string.Format("SafeCall:Execute ({0}) - Ignored {1}", callbackName, ex.GetType()));
                        }
                        else
                        {
                            Logger.Error(string.Format("SafeCall:Execute ({0}) - FAIL!!! [{1}] | RetryCount:{2} : {3}", callbackName, errorMessage, numberOfRetries, ex.GetType()), ex);
                        }
                    }

                    // A non-transient failure is not retried.
                    break;
                }
            }

            // Returns false when all attempts fail or a non-transient exception occurs.
            return result;
        }

        public delegate void SafeAction<T>(T arg);

        /// <summary>
        /// Sets Value to external component property, catches specific errors and handles gracefully + logs. Retries in a loop until MaxRetry exceeded.
        /// </summary>
        /// <typeparam name="T">Type of param</typeparam>                     
        /// <param name="callback">Action to be called</param>    
        /// <param name="param">Value to be set</param>
        /// <param name="callbackName">For log purposes (optional)</param>
        /// <param name="errorMessage">For log purposes (optional)</param>
        /// <returns>Returns true if the call succeeds. False otherwise.</returns>
        public static bool SetValue<T>(SafeAction<T> callback, T param, string callbackName = "", string errorMessage = "")
        {
            bool setValue = false;
            int numberOfRetries = 0;

            while (numberOfRetries < MaxRetry)
            {
                try
                {
                    callback(param);
                    setValue = true;

                    break;
                }
                catch (Exception ex)
                {
                    if ((ex is InvalidCastException) || (ex is RemotingException)
                        || (ex is TargetInvocationException))
                    {
                        ++numberOfRetries;

                        Logger.Info(string.Format("SafeCall:SetValue ({0}) - Failed | RetryCount:{1} ", callbackName, numberOfRetries) + ex.Message);
                        continue;
                    }
                    else
                    {
                        if (ex is ThreadAbortException)
                        {
                            Logger.Info(string.Format("SafeCall:SetValue ({0}) - Ignored {1}", callbackName, ex.GetType()));
                        }
                        else
                        {
                            // The retry count is never passed here; the RetryCount slot shows the
                            // exception type and is followed by no further text.
                            Logger.Error(string.Format("SafeCall:SetValue ({0}) - FAIL!!! [{1}] | RetryCount : {2}", callbackName, errorMessage, ex.GetType()), ex);
                        }
                    }

                    break;
                }
            }

            return setValue;
        }

        public delegate T SafeFunc<T>();

        /// <summary>
        /// Gets Value from external component method, catches specific errors and handles gracefully + logs. Retries in a loop until MaxRetry exceeded.
        /// </summary>
        /// <typeparam name="T">Type of retrun object</typeparam>
        /// <param name="func">Function delegate to get values from</param>
        /// <param name="callbackName">For log purposes (optional)</param>
        /// <param name="errorMessage">For log purposes (optional)</param>
        /// <returns></returns>
        public static T GetValue<T>(SafeFunc<T> func, string callbackName = "", string errorMessage = "")
        {
            // If all attempts fail, default(T) is returned, which callers cannot tell apart from a
            // real default value.
            T returnObj = default(T);
            int numberOfRetries = 0;

            while (numberOfRetries < MaxRetry)
            {
                try
                {
                    returnObj = func();

                    break;
                }
                catch (Exception ex)
                {
                    if ((ex is InvalidCastException) || (ex is RemotingException)
                        || (ex is TargetInvocationException))
                    {
                        ++numberOfRetries;

                        Logger.Info(string.Format("SafeCall:GetValue ({0}) - Failed | RetryCount:{1} ", callbackName, numberOfRetries) + ex.Message);
                        continue;
                    }
                    else
                    {
                        if (ex is ThreadAbortException)
                        {
                            Logger.Info(string.Format("SafeCall:GetValue ({0}) - Ignored {1}", callbackName, ex.GetType()));
                        }
                        else
                        {
                            Logger.Error(string.Format("SafeCall:GetValue ({0}) - FAIL!!! [{1}] | RetryCount:{2} : {3}", callbackName, errorMessage, numberOfRetries, ex.GetType()), ex);
                        }
                    }

                    break;
                }
            }

            return returnObj;
        }

        #endregion
    }
}
