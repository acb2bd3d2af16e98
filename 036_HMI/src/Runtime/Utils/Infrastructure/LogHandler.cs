using HMI.Core.Infrastructure.Interfaces;
using log4net;
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Xml;
using log4net.Appender;
using log4net.Config;
using log4net.Repository.Hierarchy;

namespace HMI.Runtime.Utils.Infrastructure
{
    /// <summary>
    /// Logs through log4net, configured from log4net.config next to this assembly.
    /// </summary>
    public class LogHandler : ILogHandler
    {
        private const string ConfigFileName = "log4net.config";
        private const string FileAppenderName = "LogFile";
        private const string FileAppenderType = "log4net.Appender.RollingFileAppender";
        
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Configuration runs once per AppDomain, before the first instance is created or the
        /// static logger is used.
        /// </summary>
        static LogHandler()
        {
            Configure();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public LogHandler(string appDataPath)
        {
            // The log path is redirected only when the config file declares the LogFile rolling
            // appender with an empty file value. A path set in the config file wins.
            if (UseDefaultLogFilePath() && !string.IsNullOrEmpty(appDataPath))
            {
                // The appender's File value is a path prefix. The trailing "HAT_" is the start of
                // the file name inside the Logs folder.
                string newPath = Path.Combine(appDataPath, @"Logs\HAT_");
                SetLogFilePath(newPath);
            }
        }

        public void Log(DateTime timeStamp, LogLevel logLevel, string text, Exception e = null)
        {
            switch (logLevel)
            {
                case LogLevel.DEBUG:
                    log.Debug(MakeLogLine(timeStamp, text, e));
                    break;
                case LogLevel.INFO:
                    log.Info(MakeLogLine(timeStamp, text, e));
                    break;
                case LogLevel.WARN:
                    log.Warn(MakeLogLine(timeStamp, text, e));
                    break;
                case LogLevel.ERROR:
                // Unknown levels are logged as errors.
                default:
                    log.Error(MakeLogLine(timeStamp, text, e));
                    break;
            }
        }

        /// <summary>
        /// Makes log string
        /// </summary>
        /// <param name="timeStamp"></param>
        /// <param name="message"></param>
        /// <param name="e"></param>
        /// <returns></returns>
        private string MakeLogLine(DateTime timeStamp, string message, Exception e)
        {
            // Only the top exception's message and stack are kept; inner exceptions are dropped.
            string stackTraceMsg = (e != null) ? string.Format(" | {0} \r\n{1}", e.Message, e.StackTrace) : "";

            // The process and thread ids let lines from different processes writing to the same
            // files be told apart. The timeStamp parameter is not written; log4net supplies its
            // own time.
            return string.Format("[P: {0:D6}] [T: {1:D3}] {2} {3}", Process.GetCurrentProcess().Id, Thread.CurrentThread.ManagedThreadId, message, stackTraceMsg);
        }

        /// <summary>
        /// Configures log provider to use HMI configuration.
        /// </summary>
        private static void Configure()
        {
            XmlConfigurator.Configure(new FileInfo(GetConfigFilePath()));
        }

        /// <summary>
        /// Gets configuration file path for log provider.
        /// </summary>
        /// <returns>Configuration file path of log provider.</returns>
        private static string GetConfigFilePath()
        {
            // CodeBase is a file URI and still points to the original folder under shadow copying.
            // Uri.LocalPath turns it back into a file path.
            return new Uri(Path.Combine(Path.GetDirectoryName(Assembly.GetAssembly(typeof(LogHandler)).CodeBase), ConfigFileName)).LocalPath;
        }

        public void SetLogLevel(LogLevel level)
        {
        }

        /// <summary>
        /// Sets path where logs are stored.
        /// </summary>
        /// <param name="filePath">Path where logs are stored.</param>
        public void SetLogFilePath(string filePath)
        {
            var fileAppender = GetFileAppender();

            if (fileAppender != null)
            {
                fileAppender.File = filePath;
                // log4net only applies a changed File value after ActivateOptions, which reopens
                // the file.
                fileAppender.ActivateOptions();
            }
        }

        public string GetLogFilePath()
        {
            var fileAppender = GetFileAppender();

            if (fileAppender != null)
            {
                return fileAppender.File;
            }

            return string.Empty;
        }

        /// <summary>
        /// Method determines whether default log file path should be configured after reading configuration file.
        /// </summary>
        /// <returns>Boolean value how to configure path.</returns>
        private bool UseDefaultLogFilePath()
        {
            bool result = false;
            TextReader reader = null;

            try
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.XmlResolver = null;
                // The file is read directly because it has to be checked before the appender's
                // File value is replaced.
                reader = new StreamReader(GetConfigFilePath(), true);
                xmlDoc.Load(reader);

                foreach (XmlNode node in xmlDoc.SelectNodes("//log4net//appender"))
                {
                    string appenderName = node.Attributes != null ? node.Attributes["name"]?.Value : string.Empty;
                    string appenderType = node.Attributes != null ? node.Attributes["type"]?.Value : string.Empty;

                    if (appenderName == FileAppenderName && appenderType == FileAppenderType)
                    {
                        foreach (XmlNode attributeNode in node.ChildNodes)
                        {
                            if (attributeNode.Name == "file")
                            {
                                if (string.IsNullOrEmpty(attributeNode.Attributes != null ? attributeNode.Attributes["value"]?.Value : string.Empty))
                                {
                                    result = true;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
                //no-op
            }
            finally
            {
                reader?.Dispose();
            }

            return result;
        }

        /// <summary>
        /// Gets appender object for logger
        /// </summary>
        /// <returns>RollingFileAppender to use</returns>
        private static FileAppender GetFileAppender()
        {
            // Only appenders attached to the root logger are searched.
            foreach (var appenderObject in ((Hierarchy)LogManager.GetRepository()).Root.Appenders)
            {
                if (appenderObject is RollingFileAppender &&
                    appenderObject.Name.Equals(FileAppenderName))
                {
                    return (FileAppender)appenderObject;
                }
            }

            return null;
        }
    }
}
