// Stand-in for the maker's SellaVia.Log library (not available): a log file in the temporary
// folder and the current call stack as text.
using System;
using System.Diagnostics;
using System.IO;

namespace SellaVia.Log
{
    public enum ELogType
    {
        Error,
    }

    public static class LogWriter
    {
        private static readonly string fileName = Path.Combine(Path.GetTempPath(), "SellaVia.log");

        /// <summary>Appends an entry with the time, the type, the exception and the data to the log file.</summary>
        public static void Write(ELogType type, Exception exception, string data)
        {
            File.AppendAllText(fileName, string.Format("{0:s} {1}: {2}{3}{4}{3}", DateTime.Now, type, exception, Environment.NewLine, data));
        }
    }

    public static class Logger
    {
        /// <summary>The call stack of the caller, one frame a line.</summary>
        public static string CurrentStackCustomizedLog()
        {
            return new StackTrace(1, true).ToString();
        }
    }
}
