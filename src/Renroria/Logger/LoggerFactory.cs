using System;

namespace Renroria.Logger
{
    public static class LoggerFactory
    {
        /// <summary>
        /// A logger whose lines name the given type as their page.
        /// </summary>
        public static ILogger Create(Type type)
        {
            return new ConsoleLogger(type.Name);
        }

        /// <summary>
        /// Writes "LEVEL - time 'page' message" to the console, which NUnit keeps as test output and
        /// the test report reads back.
        /// </summary>
        private class ConsoleLogger : ILogger
        {
            private readonly string page;

            internal ConsoleLogger(string page)
            {
                this.page = page;
            }

            public void Action(string message) { Write("ACTION", message); }
            public void ActionFormat(string format, params object[] args) { Write("ACTION", string.Format(format, args)); }
            public void Comment(string message) { Write("COMMENT", message); }
            public void Info(string message) { Write("INFO", message); }

            private void Write(string level, string message)
            {
                Console.Out.Write(string.Format("{0} - {1:HH:mm:ss.fff} '{2}' {3}\r\n", level, DateTime.Now, page, message));
            }
        }
    }
}
