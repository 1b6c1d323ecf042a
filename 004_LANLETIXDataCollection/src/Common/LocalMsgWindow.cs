using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using Message = Microsoft.WindowsCE.Forms.Message;

namespace LANLETIX.DataCollection
{
    /// <summary>Receives the messages that reach a control's hidden message window.</summary>
    public interface IPdtMsgHandler
    {
        void OnMsgReceived(Message msg);
    }

    /// <summary>
    /// The hidden window of a decoding or imaging control: it owns the control's trigger hot key
    /// and hands every message it receives to the control.
    /// </summary>
    public class LocalMsgWindow : MessageWindow
    {
        private readonly IPdtMsgHandler handler;
        private int hotkeyId;
        private bool registered;

        public LocalMsgWindow(IPdtMsgHandler handler)
        {
            this.handler = handler;
        }

        /// <summary>Registers vk as the hot key id, for the press and the release.</summary>
        public void Register(WinAPI.HotkeyID id, Keys vk)
        {
            Unregister();
            registered = WinAPI.RegisterHotKey(Hwnd, (int)id, (int)WinAPI.HotkeyMod.MOD_KEYUP, (int)vk);
            hotkeyId = (int)id;
        }

        public void Register(WinAPI.HotkeyID id, Decoding.TriggerKeyEnum vk)
        {
            Register(id, (Keys)vk);
        }

        public void Unregister()
        {
            if (registered)
            {
                WinAPI.UnregisterHotKey(Hwnd, hotkeyId);
                registered = false;
            }
        }

        protected override void WndProc(ref Message m)
        {
            handler.OnMsgReceived(m);
            base.WndProc(ref m);
        }
    }
}
