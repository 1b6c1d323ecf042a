using System;
using System.IO;

namespace LANLETIX.Logger
{
    /// <summary>
    /// The controls' trace log: once opened, each line is appended to the log file with the time.
    /// Lines written while it is closed are dropped.
    /// </summary>
    public class PDTTrace
    {
        private StreamWriter writer;

        public void Open(string path)
        {
            lock (this)
            {
                Close();
                writer = new StreamWriter(path, true) { AutoFlush = true };
            }
        }

        public void WriteLine(string text)
        {
            lock (this)
            {
                if (writer != null)
                {
                    writer.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") + " " + text);
                }
            }
        }

        public void Close()
        {
            lock (this)
            {
                if (writer != null)
                {
                    writer.Close();
                    writer = null;
                }
            }
        }
    }
}
