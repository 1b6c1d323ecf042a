/*
 * Runs barcode scans on the device through the DecodeDefs decoder calls, in one of two ways:
 * blocking while the trigger key is held, or asynchronously, with completion arriving as a window
 * message handled in OnMsgReceived. Each path fills the per-scan buffers (m_pchMessage, the code
 * and symbology bytes, m_nLength) and passes the result to ProcessDecodeResult. That method turns
 * the result into text, drives LEDs and sounds, raises DecodeEvent and types the data into a
 * window. m_bScanInProcess is the shared guard: an asynchronous decode or an image capture sets
 * it, and scan requests arriving meanwhile return without doing anything.
 */
namespace LANLETIX.DataCollection.PDTDecoding {
    using LANLETIX.DataCollection.Decoding;
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.Runtime.CompilerServices;
    using System.Text;
    using System.Threading;
    using System.Windows.Forms;
    using LANLETIX.DataCollection.Common;
    using Microsoft.WindowsCE.Forms;
    using Message = Microsoft.WindowsCE.Forms.Message;

    public class DecodeControl : DecodeBase, IPdtMsgHandler {
        /// <summary>
        /// Stops a second Dispose from decrementing the shared DecodeBase.nInstances counter again.
        /// </summary>
        private bool bDisposed;
        private DecodeMsg pDecodeMsg;
        private IntellImgDesc m_intellImgDesc;
        private SendKeys sendKeys;
        /// <summary>
        /// True from a successful AsyncDecode until its completion message, and for the length of
        /// CaptureIQImage. Blocking scans never set it; they only clear it through
        /// ProcessDecodeResult.
        /// </summary>
        private bool m_bScanInProcess;
        /// <summary>
        /// Guards CaptureIQImage against re-entry; a call made while a capture runs does nothing.
        /// </summary>
        private bool m_bIQInProcess;
        private bool m_bDisplayAimID;
        private bool m_bDisplayCodeID;
        private bool m_bDisplayAimModifier;
        private int m_IQImageLength;
        private TriggerKeyEnum nTriggerKey;
        private int nAimerTime;
        private bool bAutoLEDs;
        protected bool bAutoScan;
        protected LocalMsgWindow decodeWin;
        protected byte[] imageData;
        /// <summary>
        /// Receives the decoded bytes. It is reallocated at 4000 bytes before each decode because
        /// ClearMemberVariables nulls it, and only the first m_nLength bytes hold data.
        /// </summary>
        private byte[] m_pchMessage;
        private byte m_chCodeID;
        private byte m_chSymLetter;
        private byte m_chSymModifier;
        private int m_nLength;
        /// <summary>
        /// Set from decGetLastDecodeTime after a success and to 0 after any failure.
        /// </summary>
        private int m_decodeTime;
        public event DecodeEventHandler DecodeEvent;

        /// <summary>
        /// decodeWin is built around this control. Its handle is the window AsyncDecode hands to
        /// the decoder, and the TriggerKey and AutoScan setters register the hotkey on it.
        /// </summary>
        public DecodeControl() {
            this.decodeWin = new LocalMsgWindow(this);
            this.sendKeys = new SendKeys();
        }

        /// <summary>
        /// On Windows CE, both decode LEDs are switched off and the shared instance count drops
        /// once per control; the control that brings the count to 0 disconnects the decoder. On
        /// other platforms no count is kept or released.
        /// </summary>
        protected override void Dispose(bool disposing) {
            try {
                if (Environment.OSVersion.Platform == PlatformID.WinCE) {
                    PDTDevice.UtilMethods.SetLedStatus(PDTDevice.UtilMethods.LedSelect.DecodeFront, PDTDevice.UtilMethods.LedFlags.LEDOFF);
                    PDTDevice.UtilMethods.SetLedStatus(PDTDevice.UtilMethods.LedSelect.DecodeSide, PDTDevice.UtilMethods.LedFlags.LEDOFF);

                    if (!this.bDisposed) {
                        if (--DecodeBase.nInstances == 0) {
                            base.LastErrorCode = DecodeDefs.decDisconnect();
                        }
                    }
                }
                this.bDisposed = true;
                base.Dispose(disposing);
            }
            catch (Exception exception) {
                throw exception;
            }
        }

        void IPdtMsgHandler.OnMsgReceived(Message msg) {
            switch (msg.Msg) {
                case WinAPI.WM_HOTKEY: {
                        OnHotKey((WinAPI.HotkeyID)(msg.WParam).ToInt32());
                        return;
                    }
                // Completion message for an asynchronous decode posted to decodeWin. The
                // in-process flag is cleared first so that the continuous rescan below is not
                // rejected as a scan already running; a cancelled scan is not started again.
                case 14055: {
                        Result resultType = Result.RESULT_ERR_NODECODE;
                        try {
                            m_bScanInProcess = false;
                            // ClearMemberVariables nulls m_pchMessage, so it has to run before the
                            // new buffer is allocated, not after.
                            ClearMemberVariables();
                            m_pchMessage = new byte[4000];
                            resultType = DecodeDefs.decGetAsyncDecodeResult(m_pchMessage, ref m_chCodeID, ref m_chSymLetter, ref m_chSymModifier, ref m_nLength);
                            ProcessDecodeResult(resultType);
                            if (ContinuousScan && (resultType != Result.RESULT_ERR_CANCEL)) {
                                AsyncronousScanBarcode();
                            }
                            trace.WriteLine("<OnMsgReceived");
                        }
                        catch (Exception exception) {
                            throw exception;
                        }
                        return;
                    }
            }
        }

        /// <summary>
        /// The only caller, ProcessDecodeResult, checks DecodeEvent for null before calling this.
        /// </summary>
        private void RaiseDecodeEvent(DecodeEventArgs e) {
            DecodeEvent(this, e);
        }

        /// <summary>
        /// Releasing the configured trigger key, or Escape, returns focus through RestoreFocus.
        /// </summary>
        internal void OnKeyUp(object sender, KeyEventArgs e) {
            if ((int)(e.KeyCode) == (int)(this.nTriggerKey)) {
                this.RestoreFocus();
            }
            switch (e.KeyCode) {
                case Keys.Escape: {
                        this.RestoreFocus();
                        return;
                    }
            }
        }

        /// <summary>
        /// Starts a blocking scan only when four things hold: a trigger key is configured, that key
        /// is physically down right now, the hotkey is SCANDEVICE0, and no asynchronous decode or
        /// image capture holds m_bScanInProcess.
        /// </summary>
        internal void OnHotKey(WinAPI.HotkeyID code) {
            if (((int)(this.TriggerKey) != 0) && (this.TriggerKeyIsDown() && (code == WinAPI.HotkeyID.SCANDEVICE0))) {
                if (!this.m_bScanInProcess) {
                    this.ScanBarcode();
                }
            }
        }

        /// <summary>
        /// Every decode ends here. It builds pDecodeMsg, gives pass or fail feedback, notifies
        /// listeners and, on success, types the data. Bytes are decoded with the current UI
        /// culture's ANSI code page, so each single identifier byte becomes a one-character string.
        /// </summary>
        private void ProcessDecodeResult(Result result) {
            trace.WriteLine(">ProcessDecodeResult()");
            this.pDecodeMsg.ClearStruct();
            Encoding encode = Encoding.GetEncoding(CultureInfo.CurrentUICulture.TextInfo.ANSICodePage);
            if (result == Result.RESULT_SUCCESS) {
                if (base.AutoSounds) {
                    this.PlaySounds(true);
                }
                // m_nLength must not be larger than the 4000-byte buffer, or BlockCopy throws. The
                // text and rawData are built from separate copies of the same bytes.
                byte[] bTemp = new byte[m_nLength];
                Buffer.BlockCopy(m_pchMessage, 0, bTemp, 0, m_nLength);
                this.pDecodeMsg.pchMessage = encode.GetString(bTemp, 0, bTemp.Length);

                byte[] rawData = new byte[m_nLength];
                Buffer.BlockCopy(m_pchMessage, 0, rawData, 0, m_nLength);
                this.pDecodeMsg.rawData = rawData;

                this.pDecodeMsg.rResult = result;
                this.pDecodeMsg.chCodeID = encode.GetString(new byte[] { this.m_chCodeID }, 0, 1);
                this.pDecodeMsg.chSymLetter = encode.GetString(new byte[] { this.m_chSymLetter }, 0, 1);
                this.pDecodeMsg.chSymModifier = encode.GetString(new byte[] { this.m_chSymModifier }, 0, 1);
                this.pDecodeMsg.nLength = this.m_nLength;

                // The control's own text shows the data, followed by optional lines such as
                // "\r\nCodeID: " plus the code character.
                if (base.Visible) {
                    this.Text = this.pDecodeMsg.pchMessage;
                    if (this.m_bDisplayCodeID) {
                        this.Text = this.Text + "\r\nCodeID: " + this.pDecodeMsg.chCodeID;
                    }
                    if (this.m_bDisplayAimID) {
                        this.Text = this.Text + "\r\nAimID: " + this.pDecodeMsg.chSymLetter;
                    }
                    if (this.m_bDisplayAimModifier) {
                        this.Text = this.Text + "\r\nModifier: " + this.pDecodeMsg.chSymModifier;
                    }
                }
                DecodeDefs.decGetLastDecodeTime(ref this.m_decodeTime);
                if (this.AutoLEDs) {
                    PDTDevice.UtilMethods.SetLedStatus(PDTDevice.UtilMethods.LedSelect.DecodeFront, PDTDevice.UtilMethods.LedFlags.GREEN);
                }
            } else {
                // A failure also drops any image CaptureIQImage has just filled, because bIqData
                // is cleared here.
                this.pDecodeMsg.rResult = result;
                base.bIqData = null;
                this.m_decodeTime = 0;
                if (base.AutoSounds) {
                    this.PlaySounds(false);
                }
                if (this.AutoLEDs) {
                    PDTDevice.UtilMethods.SetLedStatus(PDTDevice.UtilMethods.LedSelect.DecodeFront, PDTDevice.UtilMethods.LedFlags.LEDOFF);
                }
            }
            // Any nonzero AimerTimeout, negative ones included, switches the aimer off here; the
            // scan methods switch it off themselves only for positive values.
            if (this.AimerTimeout != 0) {
                base.EnableAimer(false);
            }
            // A cancelled scan raises no event, but the LED and aimer cleanup around this still
            // runs.
            if ((result != Result.RESULT_ERR_CANCEL) && (DecodeEvent != null)) {
                this.RaiseDecodeEvent(new DecodeEventArgs(this.pDecodeMsg));
            }
            if (this.AutoLEDs) {
                PDTDevice.UtilMethods.SetLedStatus(PDTDevice.UtilMethods.LedSelect.DecodeSide, PDTDevice.UtilMethods.LedFlags.LEDOFF);
                PDTDevice.UtilMethods.SetLedStatus(PDTDevice.UtilMethods.LedSelect.DecodeFront, PDTDevice.UtilMethods.LedFlags.LEDOFF);
            }
            // Keys are typed after the event, so DecodeEvent handlers run before the data reaches
            // the target window.
            if (result == Result.RESULT_SUCCESS) {
                this.SendKeyData();
            }
            // In continuous mode the in-process flag stays as it is, because the caller either
            // loops again or, unless the scan was cancelled, starts the next asynchronous scan.
            if (base.ContinuousScan) {
                return;
            }
            this.m_bScanInProcess = false;
            trace.WriteLine("<ProcessDecodeResult()");
        }

        /// <summary>
        /// AudioMode chooses the outputs: the front speaker, the standard wav playback, or both for
        /// SND_STD_AND_FRONT. Pass and fail use different tones and different files.
        /// </summary>
        private void PlaySounds(bool pass) {
            if ((base.AudioMode == AudioDevice.SND_FRONT_SPEAKER) || (base.AudioMode == AudioDevice.SND_STD_AND_FRONT)) {
                if (pass) {
                    PDTDevice.UtilMethods.PlayFrontSpeaker(0xbb8, 50);
                } else {
                    PDTDevice.UtilMethods.PlayFrontSpeaker(500, 50);
                }
            }
            if ((base.AudioMode == AudioDevice.SND_STANDARD) || (base.AudioMode == AudioDevice.SND_STD_AND_FRONT)) {
                if (pass) {
                    PDTDevice.UtilMethods.PlaySound(@".\beep.wav");
                } else {
                    PDTDevice.UtilMethods.PlaySound(@".\buzz.wav");
                }
            }
        }

        /// <summary>
        /// Sends the message synchronously through MessageWindow.SendMessage; the GetLastError
        /// results are not used.
        /// </summary>
        private void SendMessage(IntPtr hwnd, int type, IntPtr wParam, IntPtr lParam) {
            WinAPI.GetLastError();
            Message msg = Message.Create(hwnd, type, wParam, lParam);
            WinAPI.GetLastError();
            MessageWindow.SendMessage(ref msg);
            WinAPI.GetLastError();
        }

        /// <summary>
        /// Decodes on the calling thread. If a trigger key is set but not already down, the loop
        /// never runs and the result stays NODECODE, which CheckExceptions ignores.
        /// </summary>
        private void BlockingScanBarcode() {
            try {
                Result errorType = Result.RESULT_ERR_NODECODE;
                if (this.m_bScanInProcess) {
                    return;
                }
                // The aimer stays on for AimerTimeout/100 steps of 100 ms and stops early when the
                // trigger is released: 750 gives 7 steps, at most 700 ms. With TriggerKey 0 the
                // full time always passes. A negative value means no wait, and the aimer stays on
                // until ProcessDecodeResult turns it off.
                if (this.AimerTimeout != 0) {
                    int iDelay = 100;
                    int nCount = this.AimerTimeout / iDelay;
                    base.EnableAimer(true);
                    while (((this.TriggerKeyIsDown()) || (TriggerKey == 0)) && (nCount > 0)) {
                        Thread.Sleep(iDelay);
                        nCount--;
                    }
                    if (this.AimerTimeout > 0) {
                        base.EnableAimer(false);
                    }
                }
                // Outside continuous mode, one decode is made and the thread then waits for the
                // trigger to be released before leaving. In continuous mode, decoding repeats
                // while the trigger is held, or for as long as TriggerKey is 0.
                while ((TriggerKeyIsDown()) || (TriggerKey == 0)) {
                    if (this.AutoLEDs) {
                        PDTDevice.UtilMethods.SetLedStatus(PDTDevice.UtilMethods.LedSelect.DecodeSide, PDTDevice.UtilMethods.LedFlags.GREEN);
                    }
                    ClearMemberVariables();
                    m_pchMessage = new byte[4000];
                    errorType = Result.RESULT_ERR_NODECODE;
                    trace.WriteLine("\t>decWaitForDecode()");
                    errorType = DecodeDefs.decDecodeOnKey(ScanTimeout, m_pchMessage, ref m_chCodeID, ref m_chSymLetter, ref m_chSymModifier, ref m_nLength, (int)nTriggerKey);
                    ProcessDecodeResult(errorType);
                    if (!ContinuousScan) {
                        while (TriggerKeyIsDown()) {
                            Thread.Sleep(50);
                        }
                        break;
                    }
                }
                // Only the last decode's result is checked. SUCCESS, NODECODE and NOTRIGGER return
                // quietly; any other result throws DecodeException.
                if (errorType != Result.RESULT_SUCCESS) {
                    trace.WriteLine("<ScanBarcode(bool)= " + errorType);
                    CheckExceptions(errorType);
                }
            }
            catch (Exception exception) {
                throw exception;
            }
        }

        /// <summary>
        /// Returns as soon as the decode has started; the result arrives later through
        /// OnMsgReceived, which calls this method again for continuous scanning. Any failure to
        /// start throws DecodeException, including results the blocking path would ignore.
        /// </summary>
        private void AsyncronousScanBarcode() {
            try {
                Result errorType = Result.RESULT_ERR_NODECODE;
                if (this.m_bScanInProcess) {
                    return;
                }
                if (this.AimerTimeout != 0) {
                    int iDelay = 100;
                    int nCount = this.AimerTimeout / iDelay;
                    base.EnableAimer(true);
                    while (((this.TriggerKeyIsDown()) || (TriggerKey == 0)) && (nCount > 0)) {
                        Thread.Sleep(iDelay);
                        nCount--;
                    }
                    if (this.AimerTimeout > 0) {
                        base.EnableAimer(false);
                    }
                }
                errorType = AsyncDecode();
                trace.WriteLine("<ScanBarcode(bool)= " + errorType);
                if (errorType != Result.RESULT_SUCCESS) {
                    throw (new DecodeException(errorType));
                }
            }
            catch (Exception exception) {
                throw exception;
            }
        }

        /// <summary>
        /// Does nothing unless VirtualKeyMode is set. A nonzero VirtualKeyDest is used as a window
        /// handle, and each character goes to it as WM_CHAR; with 0, the characters go through
        /// sendKeys instead.
        /// </summary>
        private void SendKeyData() {
            const int WM_CHAR = 0x0102;
            const int WM_COMMAND = 0x0111;
            IntPtr hwnd = new IntPtr(base.VirtualKeyDest);
            if (VirtualKeyMode) {
                int x;
                // Characters are counted by the decoded string's length, not by the byte length,
                // which is larger where the code page maps several bytes to one character.
                for (x = 0; x < pDecodeMsg.pchMessage.Length; x++) {
                    if (hwnd != IntPtr.Zero) {
                        SendMessage(hwnd, WM_CHAR, new IntPtr((int)pDecodeMsg.pchMessage[x]), IntPtr.Zero);
                    } else {
                        sendKeys.SendVirtualKeys(pDecodeMsg.pchMessage[x]);
                    }
                }
                if (hwnd != IntPtr.Zero) {
                    // With a target window, TAB and ENTER send the terminator's own value as one
                    // more WM_CHAR. The focus options send fixed command values as WM_COMMAND to
                    // the foreground window rather than to the target.
                    switch (VirtualKeyTerm) {
                        case VirtualKeyTermEnum.VK_NONE: {
                                return;
                            }
                        case VirtualKeyTermEnum.VK_TAB: {
                                SendMessage(hwnd, WM_CHAR, new IntPtr((int)VirtualKeyTerm), IntPtr.Zero);
                                break;
                            }
                        case VirtualKeyTermEnum.VK_ENTER: {
                                SendMessage(hwnd, WM_CHAR, new IntPtr((int)VirtualKeyTerm), IntPtr.Zero);
                                return;
                            }
                        case VirtualKeyTermEnum.VK_FOCUSNEXT: {
                                int next = 67568;
                                SendMessage(WinAPI.GetForegroundWindow(), WM_COMMAND, new IntPtr(next), IntPtr.Zero);
                                return;
                            }
                        case VirtualKeyTermEnum.VK_FOCUSPREV: {
                                int prev = 67569;
                                SendMessage(WinAPI.GetForegroundWindow(), WM_COMMAND, new IntPtr(prev), IntPtr.Zero);
                                return;
                            }
                    }

                } else {
                    // Without a target window, a nonzero terminator is sent as a pair of
                    // keybd_event calls, the second with KEYEVENTF_KEYUP.
                    IntPtr extra = IntPtr.Zero;
                    if ((int)VirtualKeyTerm != 0) {
                        WinAPI.keybd_event((byte)VirtualKeyTerm, 1, 4, ref extra);
                        WinAPI.keybd_event((byte)VirtualKeyTerm, 1, WinAPI.KEYEVENTF_KEYUP, ref extra);
                    }
                }
            }
        }

        /// <summary>
        /// Resets the per-scan results, the image descriptor and the image length before each
        /// decode, so a failed decode cannot carry data from the previous scan in pDecodeMsg.
        /// </summary>
        internal void ClearMemberVariables() {
            m_IQImageLength = 0;
            m_intellImgDesc = null;
            m_pchMessage = null;
            m_chCodeID = 0;
            m_chSymLetter = 0;
            m_chSymModifier = 0;
            m_nLength = 0;
            pDecodeMsg.ClearStruct();
        }

        /// <summary>
        /// Used only by BlockingScanBarcode; the asynchronous path throws on any result other than
        /// success.
        /// </summary>
        private void CheckExceptions(Result result) {
            switch (result) {
                case Result.RESULT_SUCCESS:
                case Result.RESULT_ERR_NODECODE:
                case Result.RESULT_ERR_NOTRIGGER: {
                        return;
                    }
            }
            throw (new DecodeException(result));
        }

        /// <summary>
        /// Prepares the decoder for an asynchronous decode, then starts one that reports to
        /// decodeWin's window. The start call is made only if the preparation succeeds, and
        /// m_bScanInProcess is set only when both succeed, so a failed start still lets new scans
        /// in.
        /// </summary>
        private unsafe Result AsyncDecode() {
            try {
                trace.WriteLine(">AsyncDecode()");
                if (this.AutoLEDs) {
                    PDTDevice.UtilMethods.SetLedStatus(PDTDevice.UtilMethods.LedSelect.DecodeSide, PDTDevice.UtilMethods.LedFlags.GREEN);
                }
                Result resultType = Result.RESULT_ERR_NOTCONNECTED;
                resultType = DecodeDefs.decInitAsyncDecode(IntPtr.Zero);
                if (resultType == Result.RESULT_SUCCESS) {
                    resultType = DecodeDefs.decAsyncDecode(ScanTimeout, decodeWin.Hwnd);
                }
                if (resultType == Result.RESULT_SUCCESS) {
                    m_bScanInProcess = true;
                }
                trace.WriteLine("<AsyncDecode()= " + resultType);
                return resultType;
            }
            catch (Exception exception) {
                throw exception;
            }
        }

        /// <summary>
        /// The result is stored in LastErrorCode, not thrown. If the pending decode then completes
        /// with RESULT_ERR_CANCEL, OnMsgReceived raises no event and does not restart continuous
        /// scanning.
        /// </summary>
        public void CancelScanBarcode() {
            trace.WriteLine(">CancelScanBarcode()");
            base.LastErrorCode = DecodeDefs.decCancelAsyncDecode();
            trace.WriteLine("<CancelScanBarcode()");
        }

        /// <summary>
        /// GetAsyncKeyState sets the high bit of its short result while the key is down, which
        /// makes the value negative.
        /// </summary>
        public bool TriggerKeyIsDown() {
            return (WinAPI.GetAsyncKeyState((int)this.nTriggerKey) < 0);
        }

        /// <summary>
        /// Decodes and then copies the image region described by imgDesc into bIqData. It makes up
        /// to five attempts, each with a fifth of ScanTimeout: 5000 gives 1000 per attempt.
        /// </summary>
        public void CaptureIQImage(IntellImgDesc imgDesc) {
            Result errorType = Result.RESULT_ERR_NODECODE;
            int n = 5;
            int nTimeout = base.ScanTimeout / n;
            if (!this.m_bIQInProcess) {
                this.m_bIQInProcess = true;
                trace.WriteLine(">CaptureIQImage(" + imgDesc + ")");

                ClearMemberVariables();
                m_pchMessage = new byte[4000];
                this.m_intellImgDesc = imgDesc;

                // The buffer holds width x height bytes, each side scaled by resolution, with the
                // width rounded down to a multiple of 4: width 161 at resolution 2 gives 322, then
                // 320.
                int height = imgDesc.height * imgDesc.resolution;
                int width = imgDesc.width * imgDesc.resolution;
                width = (width / 4) * 4;
                if (base.bIqData != null) {
                    base.bIqData = null;
                }
                base.bIqData = new byte[width * height];
                m_IQImageLength = 0;
                this.m_bScanInProcess = true;

                // A failed decode or image call uses up an attempt and loops; success ends the
                // loop, and SMARTIMAGETOOLARGE ends it at once with that result.
                while (n > 0) {
                    trace.WriteLine(">decWaitForDecode()");
                    errorType = DecodeDefs.decDecodeOnKey(nTimeout, m_pchMessage, ref m_chCodeID, ref m_chSymLetter, ref m_chSymModifier, ref m_nLength, (int)nTriggerKey);
                    trace.WriteLine("<decWaitForDecode()");

                    if (errorType == Result.RESULT_SUCCESS) {
                        trace.WriteLine(">decGetIntellImage()");
                        errorType = DecodeDefs.decGetIntellImage(this.m_intellImgDesc, base.bIqData, ref this.m_IQImageLength);
                        trace.WriteLine("<decGetIntellImage()");

                        // A bad-region result retries, using up one of the five attempts like any
                        // other failure.
                        if (errorType == Result.RESULT_ERR_BADREGION) {
                            n--;
                            continue;
                        }
                        if (errorType == Result.RESULT_ERR_SMARTIMAGETOOLARGE) {
                            break;
                        }
                    }
                    n--;
                    if (errorType == Result.RESULT_SUCCESS) {
                        break;
                    }
                }
                // The last result goes through ProcessDecodeResult. A capture whose decode worked
                // but whose image call failed is therefore reported as a failure, and bIqData is
                // cleared.
                this.ProcessDecodeResult(errorType);
                // Waits for the trigger to be released, then clears both flags; with TriggerKey 0
                // there is no wait.
                while (this.TriggerKeyIsDown() && (this.TriggerKey != 0)) {
                    Thread.Sleep(50);
                }
                this.m_bScanInProcess = false;
                this.m_bIQInProcess = false;
                trace.WriteLine("<CaptureIQImage()");
            }
        }

        /// <summary>
        /// Hides the base ScanBarcode and always blocks.
        /// </summary>
        public new void ScanBarcode() {
            BlockingScanBarcode();
        }

        /// <summary>
        /// true starts an asynchronous decode and returns at once; false blocks until the decode
        /// ends, or in continuous mode until the trigger is released.
        /// </summary>
        public void ScanBarcode(bool bNonBlocking) {
            try {
                if (bNonBlocking) {
                    AsyncronousScanBarcode();
                } else { 
                    BlockingScanBarcode();
                }
            }
            catch (Exception exception) {
                throw exception;
            }
        }

        public void Clear() {
            try {
                this.Text = "";
                this.Refresh();
            }
            catch (Exception exception) {
                throw exception;
            }
        }

        /// <summary>
        /// Value in milliseconds, used in 100 ms steps by the scan methods. 0 skips the aimer, a
        /// positive value shows it for up to that long, and a negative value turns it on without
        /// waiting.
        /// </summary>
        public int AimerTimeout {
            get {
                return this.nAimerTime;
            }
            set {
                this.nAimerTime = value;
            }
        }

        [DefaultValue(true)]
        public bool AutoLEDs {
            get {
                return this.bAutoLEDs;
            }
            set {
                this.bAutoLEDs = value;
            }
        }

        public bool AimIDDisplay {
            get {
                return this.m_bDisplayAimID;
            }
            set {
                this.m_bDisplayAimID = value;
            }
        }

        public bool CodeIDDisplay {
            get {
                return this.m_bDisplayCodeID;
            }
            set {
                this.m_bDisplayCodeID = value;
            }
        }

        public bool ModifierDisplay {
            get {
                return this.m_bDisplayAimModifier;
            }
            set {
                this.m_bDisplayAimModifier = value;
            }
        }

        public TriggerKeyEnum TriggerKey {
            get {
                return this.nTriggerKey;
            }
            // This setter and the AutoScan setter apply the same rule, so the hotkey ends up
            // registered only when a nonzero key and AutoScan are both set, whichever is assigned
            // last. Off Windows CE, nothing is registered or removed.
            set {
                nTriggerKey = value;
                if (Environment.OSVersion.Platform == PlatformID.WinCE) {
                    if (nTriggerKey != 0 && bAutoScan) {
                        decodeWin.Register(WinAPI.HotkeyID.SCANDEVICE0, nTriggerKey);
                    }
                    else {
                        decodeWin.Unregister();
                    }
                }
            }
        }

        public bool AutoScan {
            get {
                return bAutoScan;
            }
            // A hotkey-started scan needs AutoScan true and a nonzero TriggerKey; turning AutoScan
            // off removes the registration.
            set {
                bAutoScan = value;
                if (Environment.OSVersion.Platform == PlatformID.WinCE) {
                    if (nTriggerKey != 0 && bAutoScan) {
                        decodeWin.Register(WinAPI.HotkeyID.SCANDEVICE0, nTriggerKey);
                    }
                    else {
                        decodeWin.Unregister();
                    }
                }
            }
        }

        private delegate void DelegateMethodRaiseDecodeEvent(DecodeEventArgs e);

        private static IntPtr hImageWnd = IntPtr.Zero;
    }
}
