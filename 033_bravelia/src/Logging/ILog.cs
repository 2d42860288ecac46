/*
 * Logging facade with five levels, each with plain, message-plus-exception and format overloads,
 * plus one enabled flag per level. Its member set matches log4net's ILog.
 */
using System;

using log4net;

namespace bravelia.Logging
{
    /// <summary>
    /// Inside bravelia.Logging this name takes precedence over the imported log4net.ILog.
    /// </summary>
    public interface ILog
    {
        void Debug(object message);
        void Debug(object message, Exception exception);
        void DebugFormat(string format, params object[] args);
        void Info(object message);
        void Info(object message, Exception exception);
        void InfoFormat(string format, params object[] args);
        void Warn(object message);
        void Warn(object message, Exception exception);
        void WarnFormat(string format, params object[] args);
        void Error(object message);
        void Error(object message, Exception exception);
        void ErrorFormat(string format, params object[] args);
        void Fatal(object message);
        void Fatal(object message, Exception exception);
        void FatalFormat(string format, params object[] args);

        /// <summary>
        /// Check these flags before building costly messages so that work is skipped for disabled
        /// levels.
        /// </summary>
        bool IsFatalEnabled { get; }
        bool IsWarnEnabled { get; }
        bool IsInfoEnabled { get; }
        bool IsDebugEnabled { get; }
        bool IsErrorEnabled { get; }
    }
}
