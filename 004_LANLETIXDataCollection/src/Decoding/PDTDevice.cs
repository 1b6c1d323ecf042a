/*
 * Wraps pdtdevice.dll's device functions and coredll's PlaySound behind static methods. PlaySound
 * and SerialNumber reduce the native signatures to simpler calls: PlaySound takes only a file
 * name, and SerialNumber returns text read from a 64-character buffer.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace LANLETIX.DataCollection.PDTDevice
{
    /// <summary>The handheld's device functions: scan LEDs, front speaker, sounds, serial number.</summary>
    public static class UtilMethods
    {
        private const string Dll = "pdtdevice.dll";

        public enum LedSelect
        {
            DecodeFront = 0,
            DecodeSide = 1,
        }

        public enum LedFlags
        {
            LEDOFF = 0,
            GREEN = 1,
        }

        [DllImport(Dll)]
        public static extern bool SetLedStatus(LedSelect led, LedFlags flags);

        [DllImport(Dll)]
        public static extern bool PlayFrontSpeaker(int frequency, int milliseconds);

        [DllImport(Dll)]
        private static extern int GetSerialNumber(StringBuilder buffer, int size);

        [DllImport("coredll.dll")]
        private static extern bool PlaySound(string file, System.IntPtr module, int flags);

        /// <summary>
        /// SND_FILENAME makes the first argument a file path and SND_ASYNC returns at once; OR-ed
        /// together they give 0x00020001.
        /// </summary>
        private const int SND_FILENAME = 0x00020000;
        private const int SND_ASYNC = 0x0001;

        /// <summary>Plays a wave file without waiting for its end.</summary>
        public static bool PlaySound(string file)
        {
            return PlaySound(file, System.IntPtr.Zero, SND_FILENAME | SND_ASYNC);
        }

        /// <summary>The device's serial number.</summary>
        public static string SerialNumber()
        {
            var buffer = new StringBuilder(64);
            // The capacity, 64, is passed as the size limit, and the text is then read from the
            // buffer whatever GetSerialNumber returns.
            GetSerialNumber(buffer, buffer.Capacity);
            return buffer.ToString();
        }
    }
}
