using System;
using System.Runtime.InteropServices;

namespace LANLETIX.DataCollection
{
    /// <summary>
    /// The operating-system functions (coredll.dll) and the device check (pdtdevice.dll) that the
    /// decoding and imaging controls call.
    /// </summary>
    public static class WinAPI
    {
        public const int WM_HOTKEY = 0x0312;
        public const int KEYEVENTF_KEYUP = 0x0002;

        /// <summary>Hot-key identifiers; the imaging control registers its own id (0xC500).</summary>
        public enum HotkeyID
        {
            SCANDEVICE0 = 0xC400,
        }

        /// <summary>Hot-key modifiers; MOD_KEYUP asks for a message on release too.</summary>
        public enum HotkeyMod
        {
            MOD_NONE = 0x0000,
            MOD_KEYUP = 0x1000,
        }

        [DllImport("coredll.dll")]
        public static extern int GetLastError();

        [DllImport("coredll.dll")]
        public static extern IntPtr GetForegroundWindow();

        [DllImport("coredll.dll")]
        public static extern void keybd_event(byte bVk, byte bScan, int dwFlags, ref IntPtr dwExtraInfo);

        [DllImport("coredll.dll")]
        public static extern short GetAsyncKeyState(int vKey);

        [DllImport("coredll.dll")]
        public static extern bool RegisterHotKey(IntPtr hWnd, int id, int fsModifiers, int vk);

        [DllImport("coredll.dll")]
        public static extern bool UnregisterHotKey(IntPtr hWnd, int id);

        /// <summary>True when the device carries the scan engine that these controls drive.</summary>
        [DllImport("pdtdevice.dll")]
        public static extern bool IsValidDevice();
    }
}

namespace LANLETIX.DataCollection.Common { }

namespace LANLETIX.DataCollection.WinCE.Common { }
