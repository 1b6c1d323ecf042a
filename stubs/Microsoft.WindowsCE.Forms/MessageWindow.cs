// Stand-in for Microsoft.WindowsCE.Forms.MessageWindow: a hidden window that receives window messages.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Microsoft.WindowsCE.Forms
{
    public class MessageWindow
    {
        // Messages that native code posts (coredll's PostMessage) come back through this callback.
        private delegate int PostCallback(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam);

        [DllImport("coredll.dll")]
        private static extern void SetPostMessageCallback(PostCallback callback);

        private static readonly Dictionary<IntPtr, MessageWindow> windows = new Dictionary<IntPtr, MessageWindow>();
        private static readonly PostCallback fromNative = (h, m, w, l) => Post(Message.Create(h, m, w, l)) ? 1 : 0;
        private static bool hooked;

        // The hidden control whose thread receives the messages; its handle is this window's Hwnd.
        private readonly Control sink = new Control();

        public MessageWindow()
        {
            Hwnd = sink.Handle;
            lock (windows)
            {
                windows[Hwnd] = this;
                if (!hooked)
                {
                    SetPostMessageCallback(fromNative);
                    hooked = true;
                }
            }
        }

        public IntPtr Hwnd { get; }

        protected virtual void WndProc(ref Message m)
        {
        }

        /// <summary>Delivers m to its window on the window's thread and waits until it is handled.</summary>
        public static void SendMessage(ref Message m)
        {
            MessageWindow w = Find(m.HWnd);
            if (w != null)
            {
                Message copy = m;
                w.sink.Invoke((MethodInvoker)delegate { w.WndProc(ref copy); });
            }
        }

        private static bool Post(Message m)
        {
            MessageWindow w = Find(m.HWnd);
            if (w == null)
            {
                return false;
            }
            w.sink.BeginInvoke((MethodInvoker)delegate { w.WndProc(ref m); });
            return true;
        }

        private static MessageWindow Find(IntPtr hwnd)
        {
            lock (windows)
            {
                windows.TryGetValue(hwnd, out MessageWindow w);
                return w;
            }
        }
    }
}
