/*
 * Wraps log4net loggers behind the ILog interface and sets up where their output goes. GetLogger
 * hands out one wrapper per type from a shared cache, and each wrapper forwards every call to the
 * log4net logger it was built with. configureLogOutput loads an XML configuration and can first
 * publish a log file path for it to use. addColoredConsoleAppender attaches a colored console
 * appender to the root logger, so output from all loggers of the default repository also reaches
 * the console.
 */
using System;
using System.Collections.Generic;
using System.IO;
using log4net;
using log4net.Appender;
using log4net.Config;
using log4net.Layout;
using log4net.Repository.Hierarchy;

namespace bravelia.Logging
{
    /// <summary>
    /// helper class for log4net logging.
    /// </summary>
    public sealed class LogManager : ILog
    {
        /// <summary>
        /// Cache of wrappers keyed by the type's ToString() text; it is shared by all threads and
        /// guarded by locking on the dictionary itself.
        /// </summary>
        private readonly static IDictionary<string, ILog> mLogger;

        private readonly log4net.ILog mLog;

        private LogManager(log4net.ILog logger)
        {
            this.mLog = logger;
        }

        /// <summary>
        /// Returns the cached wrapper for the type, or creates, stores and returns a new one, so
        /// repeated calls for one type yield the same instance.
        /// </summary>
        public static ILog GetLogger(Type type)
        {
            var key = type.ToString();
            // The lock makes lookup and insert one step, so two threads asking for a new type at
            // once cannot create two wrappers.
            lock (mLogger)
            {
                if (!mLogger.TryGetValue(key, out var logger))
                {
                    mLogger[key] = logger = new LogManager(log4net.LogManager.GetLogger(type));
                }
                return logger;
            }
        }

        /// <summary>
        /// optionally the output log file can be set.
        /// </summary>
        /// <param name="configFile">log4net configuration file</param>
        /// <param name="logFileName">fully qualified log file name</param>
        public static void configureLogOutput(string configFile, string logFileName = null)
        {
            // A missing config file makes the call return silently: neither the log file property
            // nor any configuration is applied.
            if (!File.Exists(configFile)) return;
            if (!String.IsNullOrEmpty(logFileName))
            {
                // manual setting of log file name has to be done obviously before, at least for first logging output
                var logDir = Path.GetDirectoryName(logFileName);
                // The directory is created only when the path has a directory part; for a bare
                // name such as "app.log" it is empty and this step is skipped.
                if (!String.IsNullOrEmpty(logDir) && !Directory.Exists(logDir))
                    Directory.CreateDirectory(logDir);
                // Stored as a global context property, which log4net can resolve when the
                // configuration below is loaded.
                log4net.GlobalContext.Properties["LogFileName"] = logFileName;
            }
            // ConfigureAndWatch also reloads the configuration whenever the file changes later.
            XmlConfigurator.ConfigureAndWatch(new FileInfo(configFile));
        }

        /// <summary>
        /// Add appender for colored console output
        /// </summary>
        public static void addColoredConsoleAppender()
        {
            Hierarchy hier = (Hierarchy)log4net.LogManager.GetRepository();
            Logger root = hier.Root;
            // The pattern pads the level to five characters, left-aligned, so "INFO" is written as
            // "INFO " and messages line up after it.
            PatternLayout layoutPattern = new PatternLayout("%date %-5level %message%newline");

            ManagedColoredConsoleAppender cca = new ManagedColoredConsoleAppender();
            cca.Layout = layoutPattern;
            // Fatal entries get white text on red; the other mapped levels below change only the
            // text color.
            cca.AddMapping(new ManagedColoredConsoleAppender.LevelColors()
            {
                Level = log4net.Core.Level.Fatal,
                ForeColor = ConsoleColor.White,
                BackColor = ConsoleColor.Red
            });
            cca.AddMapping(new ManagedColoredConsoleAppender.LevelColors()
            {
                Level = log4net.Core.Level.Error,
                ForeColor = ConsoleColor.Red
            });
            cca.AddMapping(new ManagedColoredConsoleAppender.LevelColors()
            {
                Level = log4net.Core.Level.Warn,
                ForeColor = ConsoleColor.Yellow
            });
            cca.AddMapping(new ManagedColoredConsoleAppender.LevelColors()
            {
                Level = log4net.Core.Level.Info,
                ForeColor = ConsoleColor.Green
            });
            cca.AddMapping(new ManagedColoredConsoleAppender.LevelColors()
            {
                Level = log4net.Core.Level.Debug,
                ForeColor = ConsoleColor.Cyan
            });
            // ActivateOptions applies the layout and color mappings set above, so it has to come
            // after them and before the appender is attached.
            cca.ActivateOptions();
            // Each call adds another appender to the root, so calling this twice prints every
            // console line twice.
            root.AddAppender(cca);
        }

        #region ILogger Member

        /// <summary>
        /// The explicit interface members below pass each call through unchanged to the wrapped
        /// log4net logger and are reachable only through an ILog reference.
        /// </summary>
        bool ILog.IsDebugEnabled
        {
            get { return mLog.IsDebugEnabled; }
        }

        bool ILog.IsInfoEnabled
        {
            get { return mLog.IsInfoEnabled; }
        }

        bool ILog.IsWarnEnabled
        {
            get { return mLog.IsWarnEnabled; }
        }

        bool ILog.IsErrorEnabled
        {
            get { return mLog.IsErrorEnabled; }
        }

        bool ILog.IsFatalEnabled
        {
            get { return mLog.IsFatalEnabled; }
        }

        void ILog.Debug(object message)
        {
            mLog.Debug(message);
        }

        void ILog.Debug(object message, Exception exception)
        {
            mLog.Debug(message, exception);
        }

        void ILog.DebugFormat(string format, params object[] args)
        {
            mLog.DebugFormat(format, args);
        }

        void ILog.Info(object message)
        {
            mLog.Info(message);
        }

        void ILog.Info(object message, Exception exception)
        {
            mLog.Info(message, exception);
        }

        void ILog.InfoFormat(string format, params object[] args)
        {
            mLog.InfoFormat(format, args);
        }

        void ILog.Warn(object message)
        {
            mLog.Warn(message);
        }

        void ILog.Warn(object message, Exception exception)
        {
            mLog.Warn(message, exception);
        }

        void ILog.WarnFormat(string format, params object[] args)
        {
            mLog.WarnFormat(format, args);
        }

        void ILog.Error(object message)
        {
            mLog.Error(message);
        }

        void ILog.Error(object message, Exception exception)
        {
            mLog.Error(message, exception);
        }

        void ILog.ErrorFormat(string format, params object[] args)
        {
            mLog.ErrorFormat(format, args);
        }

        void ILog.Fatal(object message)
        {
            mLog.Fatal(message);
        }

        void ILog.Fatal(object message, Exception exception)
        {
            mLog.Fatal(message, exception);
        }

        void ILog.FatalFormat(string format, params object[] args)
        {
            mLog.FatalFormat(format, args);
        }

        #endregion

        /// <summary>
        /// The static constructor runs before any static member is used, so GetLogger never locks
        /// on a null dictionary.
        /// </summary>
        static LogManager()
        {
            mLogger = new Dictionary<string, ILog>();
        }
    }
}
