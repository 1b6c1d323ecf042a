/*
 * Captures everything written to the process's standard error, file descriptor 2, while an action
 * runs, and returns it as text. The tests search this text for the native calls they expect, and
 * for the order those calls came in.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace Device.Tests
{
    /// <summary>Reads what the native stand-ins write to standard error while an action runs.</summary>
    static class NativeLog
    {
        [DllImport("libc")] static extern int dup(int fd);
        [DllImport("libc")] static extern int dup2(int fd, int fd2);
        [DllImport("libc")] static extern int fflush(IntPtr stream);

        public static string During(Action action)
        {
            string file = Path.GetTempFileName();
            // Keeps a duplicate of the real standard error so it can be restored afterwards.
            int saved = dup(2);
            using (var log = new FileStream(file, FileMode.Create))
            {
                // On Unix the FileStream's handle is its file descriptor, so fd 2 now writes into
                // the temp file.
                dup2((int)log.SafeFileHandle.DangerousGetHandle(), 2);
                try { action(); }
                finally { fflush(IntPtr.Zero); dup2(saved, 2); }
            }
            // The file is read only after the stream is closed, so all output is in it.
            string text = File.ReadAllText(file);
            File.Delete(file);
            return text;
        }
    }
}
