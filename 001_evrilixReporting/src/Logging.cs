namespace evrilix.Reporting
{
    using System;
    using System.Diagnostics;
    using System.Runtime.InteropServices;
    using evrilix.Reporting.Repository;

    public enum LogLevels { Debug = 0, Info = 1, Warn = 2, Error = 3 }

    /// <summary>Logger of the component and its data providers.</summary>
    public interface ILlLogger
    {
        void Debug(LogCategory category, string message, params object[] args);
        void Info(LogCategory category, string message, params object[] args);
        void Warn(LogCategory category, string message, params object[] args);
        void Error(LogCategory category, string message, params object[] args);
        bool WantOutput(LogLevels level, LogCategory category);
    }

    /// <summary>Implemented by objects that log through an ILlLogger given to them.</summary>
    public interface ISupportsLogger
    {
        void SetLogger(ILlLogger logger, bool overrideExisting);
    }

    public static class LoggingHelper
    {
        /// <summary>Writes to the debug output (System.Diagnostics.Debug).</summary>
        public static readonly ILlLogger LlCoreDebugOutputLogger = new DebugOutputLogger();

        internal static readonly ILlLogger NullLogger = LlCoreDebugOutputLogger;

        /// <summary>Logs an exception with its inner exceptions.</summary>
        public static void LogExceptionDetails(Exception ex, ILlLogger logger = null)
        {
            logger = logger ?? LlCoreDebugOutputLogger;
            for (var e = ex; e != null; e = e.InnerException)
            {
                logger.Error(LogCategory.Net, "{0}: {1}\n{2}", e.GetType().FullName, e.Message, e.StackTrace);
            }
        }

        private sealed class DebugOutputLogger : ILlLogger
        {
            private static void Write(string level, LogCategory category, string message, object[] args)
            {
                System.Diagnostics.Debug.WriteLine(level + " [" + category + "] " + (args != null && args.Length > 0 ? string.Format(message, args) : message));
            }
            public void Debug(LogCategory category, string message, params object[] args) { Write("DEBUG", category, message, args); }
            public void Info(LogCategory category, string message, params object[] args) { Write("INFO", category, message, args); }
            public void Warn(LogCategory category, string message, params object[] args) { Write("WARN", category, message, args); }
            public void Error(LogCategory category, string message, params object[] args) { Write("ERROR", category, message, args); }
            public bool WantOutput(LogLevels level, LogCategory category) { return Debugger.IsAttached; }
        }

        /// <summary>Logs into an engine debug sink handed over as a COM pointer (or to the debug output without one).</summary>
        internal sealed class FixedDebugSink2LoggerAdapter : ILlLogger, IDisposable
        {
            private ILlDebugSink _sink;

            public FixedDebugSink2LoggerAdapter(IntPtr debugSink)
            {
                if (debugSink != IntPtr.Zero) _sink = Marshal.GetObjectForIUnknown(debugSink) as ILlDebugSink;
            }

            private void Write(LogLevels level, LogCategory category, string message, object[] args)
            {
                string text = args != null && args.Length > 0 ? string.Format(message, args) : message;
                if (_sink != null) _sink.Output((int)level, (int)category, text);
                else LlCoreDebugOutputLogger.Debug(category, "{0}", text);
            }
            public void Debug(LogCategory category, string message, params object[] args) { Write(LogLevels.Debug, category, message, args); }
            public void Info(LogCategory category, string message, params object[] args) { Write(LogLevels.Info, category, message, args); }
            public void Warn(LogCategory category, string message, params object[] args) { Write(LogLevels.Warn, category, message, args); }
            public void Error(LogCategory category, string message, params object[] args) { Write(LogLevels.Error, category, message, args); }
            public bool WantOutput(LogLevels level, LogCategory category) { return true; }
            public void Dispose() { _sink = null; }
        }

        /// <summary>Hands an ILlLogger to the engine as a debug sink.</summary>
        [ComVisible(true)]
        internal sealed class Logger2DebugSinkAdapter : ILlDebugSink
        {
            private readonly ILlLogger _logger;
            public Logger2DebugSinkAdapter(ILlLogger logger) { _logger = logger; }
            public int Output(int level, int category, string text)
            {
                switch ((LogLevels)level)
                {
                    case LogLevels.Error: _logger.Error((LogCategory)category, "{0}", text); break;
                    case LogLevels.Warn: _logger.Warn((LogCategory)category, "{0}", text); break;
                    case LogLevels.Info: _logger.Info((LogCategory)category, "{0}", text); break;
                    default: _logger.Debug((LogCategory)category, "{0}", text); break;
                }
                return 0;
            }
        }
    }
}
