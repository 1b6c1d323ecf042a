using System;
using System.ComponentModel;
using System.Windows.Forms;
using LANLETIX.DataCollection.Decoding;
using LANLETIX.Logger;

namespace LANLETIX.DataCollection.PDTDecoding
{
    /// <summary>
    /// Base of the decoding control: connects the decoder when the first control is created and
    /// keeps the scan settings.
    /// </summary>
    public class DecodeBase : Control
    {
        // The number of live controls; the last one to go disconnects the decoder.
        protected static int nInstances;
        protected static PDTTrace trace = new PDTTrace();
        protected byte[] bIqData;
        protected Control savedFocus;
        private Result result;
        private bool bAutoSounds = true;
        private AudioDevice nAudioMode = AudioDevice.SND_STANDARD;
        private int nScanTimeout = 5000;

        public DecodeBase()
        {
            if (nInstances++ == 0)
            {
                LastErrorCode = DecodeDefs.decConnect();
            }
        }

        /// <summary>The last result of the decoder; setting an error throws it as a DecodeException.</summary>
        protected Result LastErrorCode
        {
            get { return result; }
            set
            {
                result = value;
                if (result != Result.RESULT_SUCCESS)
                {
                    throw new DecodeException(result);
                }
            }
        }

        [DefaultValue(true)]
        public bool AutoSounds
        {
            get { return this.bAutoSounds; }
            set { this.bAutoSounds = value; }
        }

        public bool ContinuousScan { get; set; }

        [DefaultValue(AudioDevice.SND_STANDARD)]
        public AudioDevice AudioMode
        {
            get { return this.nAudioMode; }
            set { this.nAudioMode = value; }
        }

        /// <summary>Milliseconds a scan waits for a barcode.</summary>
        [DefaultValue(5000)]
        public int ScanTimeout
        {
            get { return this.nScanTimeout; }
            set { this.nScanTimeout = value; }
        }

        /// <summary>The window that decoded text is typed into (VirtualKeyMode); 0 for the focused one.</summary>
        public int VirtualKeyDest { get; set; }

        public bool VirtualKeyMode { get; set; }

        public VirtualKeyTermEnum VirtualKeyTerm { get; set; }

        public void EnableAimer(bool on)
        {
            DecodeDefs.decAimerOn(on);
        }

        protected void RestoreFocus()
        {
            if (savedFocus != null)
            {
                savedFocus.Focus();
            }
        }
    }
}
