using System;

namespace LANLETIX.DataCollection.PDTDecoding
{
    /// <summary>Types decoded text into the focused window as key presses.</summary>
    public class SendKeys
    {
        public void SendVirtualKeys(char c)
        {
            IntPtr extra = IntPtr.Zero;
            byte vk = (byte)char.ToUpperInvariant(c);
            WinAPI.keybd_event(vk, 0, 0, ref extra);
            WinAPI.keybd_event(vk, 0, WinAPI.KEYEVENTF_KEYUP, ref extra);
        }
    }
}
