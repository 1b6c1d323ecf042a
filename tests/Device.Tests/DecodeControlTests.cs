/*
 * Tests DecodeControl by feeding it barcodes from a temporary text file and checking what its
 * DecodeEvent delivers. ScanFile points the decoder at a new file, and later scans take the lines
 * in order until none are left, when a scan reports no decode. Each test subscribes Decoded, which
 * collects every DecodeMsg into the shared results list, so the list grows across all the scans in
 * that test. Blocking scans fill the list before they return. Asynchronous scans arrive through
 * the Windows message loop, which WaitFor pumps.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using LANLETIX.DataCollection.Decoding;
using LANLETIX.DataCollection.PDTDecoding;
using Xunit;

namespace Device.Tests
{
    public class DecodeControlTests
    {
        /// <summary>
        /// One list per test: xUnit makes a new instance of the class for every test, so results
        /// never carry messages from another test.
        /// </summary>
        readonly List<DecodeMsg> results = new List<DecodeMsg>();

        void Decoded(object sender, DecodeEventArgs e)
        {
            results.Add(e.DecodeMsg);
        }

        static void ScanFile(params string[] barcodes)
        {
            // GetTempFileName creates an empty file and returns its path. Each call gives a new
            // file, so a test never reads barcodes left over from another test.
            string file = Path.GetTempFileName();
            // in Shift-JIS (code page 932), whose ASCII characters are the same bytes
            File.WriteAllLines(file, barcodes, Encoding.GetEncoding(932));
            // The decoder finds its barcodes through this process-wide variable. Only the most
            // recent ScanFile call counts.
            Environment.SetEnvironmentVariable("LANLETIX_SCANS", file);
        }

        static void WaitFor(Func<bool> done, double seconds = 5)
        {
            // The deadline is read from the wall clock. On timeout the loop simply ends, and the
            // caller's assertions then report the missing result.
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!done() && DateTime.Now < end)
            {
                // Pumping messages here lets a result posted to the control's message window reach
                // DecodeEvent on this thread.
                Application.DoEvents();
            }
        }

        [Fact]
        public void BlockingScanReturnsTheBarcodesInOrderThenNoDecode()
        {
            ScanFile("4006381333931", "ITEM-7", "\u30a2-1");
            // The three Display flags decide the extra lines in the control's Text (checked
            // below). AutoLEDs and VirtualKeyMode produce the LED and key-press calls in the log.
            using (var scanner = new DecodeControl { CodeIDDisplay = true, AimIDDisplay = true, ModifierDisplay = true, AutoLEDs = true, VirtualKeyMode = true })
            {
                scanner.DecodeEvent += Decoded;
                // a Japanese device, whose code page (932) gives the third barcode's first character two bytes
                CultureInfo ui = Thread.CurrentThread.CurrentUICulture;
                Thread.CurrentThread.CurrentUICulture = new CultureInfo("ja-JP");
                string log;
                // Four blocking scans read three barcodes, so the fourth finds the file used up.
                // The native log is captured only while the scans run.
                try { log = NativeLog.During(() => { scanner.ScanBarcode(); scanner.ScanBarcode(); scanner.ScanBarcode(); scanner.ScanBarcode(false); }); }
                finally { Thread.CurrentThread.CurrentUICulture = ui; }

                Assert.Equal(4, results.Count);
                // Every result reaches the list before ScanBarcode returns, so the indexes follow
                // the scan order.
                Assert.Equal(Result.RESULT_SUCCESS, results[0].rResult);
                Assert.Equal("4006381333931", results[0].pchMessage);
                Assert.Equal("E", results[0].chSymLetter);
                Assert.Equal("ITEM-7", results[1].pchMessage);
                // Here nLength equals the character count, because each ASCII character is one
                // byte in code page 932.
                Assert.Equal(6, results[1].nLength);
                Assert.Equal("\u30a2-1", results[2].pchMessage);
                // The exhausted file gives a no-decode result with no message rather than an
                // exception.
                Assert.Equal(Result.RESULT_ERR_NODECODE, results[3].rResult);
                Assert.Null(results[3].pchMessage);
                // the control shows the last barcode read with its code, aim and modifier, as asked
                Assert.Equal("\u30a2-1\r\nCodeID: c\r\nAimID: C\r\nModifier: 0", scanner.Text);
                Assert.Contains("pdtdevice: SetLedStatus(DecodeFront, GREEN)", log);
                // Both sound files play somewhere in the four scans. Contains only checks that
                // each appears, not which scan played it.
                Assert.Contains("coredll: PlaySound(\".\\beep.wav\"", log);
                Assert.Contains("coredll: PlaySound(\".\\buzz.wav\"", log);
                // typed into the focused window, as key presses
                Assert.Contains("coredll: keybd_event(vk 52, down)", log);
            }
        }

        [Fact]
        public void AsynchronousScanDeliversItsResultThroughTheMessageWindow()
        {
            // Two barcodes: the first is for the asynchronous scan, and the second must survive
            // the cancelled scan.
            ScanFile("A-1", "A-2");
            using (var scanner = new DecodeControl())
            {
                scanner.DecodeEvent += Decoded;
                // The asynchronous scan returns at once. The result only appears once the message
                // loop runs.
                scanner.ScanBarcode(true);
                WaitFor(() => results.Count > 0);
                Assert.Single(results);
                Assert.Equal("A-1", results[0].pchMessage);

                // A cancelled scan, even in continuous mode, raises nothing and leaves the barcode for the next scan.
                scanner.ContinuousScan = true;
                scanner.ScanBarcode(true);
                scanner.CancelScanBarcode();
                // A condition that is never true turns WaitFor into a fixed half-second pump,
                // which gives any stray result from the cancelled scan time to arrive.
                WaitFor(() => false, 0.5);
                Assert.Single(results);
                scanner.ContinuousScan = false;
                // A blocking, non-continuous scan gets the barcode the cancelled scan left behind.
                scanner.ScanBarcode();
                Assert.Equal("A-2", results[1].pchMessage);
            }
        }

        [Fact]
        public void CaptureIQImageFillsTheRegion()
        {
            // The first line is read by the first capture. The five that follow are there for the
            // later captures' attempts.
            ScanFile("IQ", "B-1", "B-2", "B-3", "B-4", "B-5");
            using (var scanner = new DecodeControl())
            {
                scanner.DecodeEvent += Decoded;
                // Reads DecodeBase's private image buffer through reflection. Wrapping it in a
                // Func makes each call read the field's current value.
                Func<byte[]> image = () => (byte[])typeof(DecodeBase).GetField("bIqData", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(scanner);
                scanner.CaptureIQImage(new IntellImgDesc(1, 0, 0, 50, 20, 1));
                Assert.Equal("IQ", results[0].pchMessage);
                // For this descriptor the buffer holds 48 × 20 = 960 bytes.
                Assert.Equal(48 * 20, image().Length);
                Assert.Contains((byte)0, image());

                // a bad region uses up one of the five attempts, each reading a barcode
                scanner.CaptureIQImage(new IntellImgDesc(1, 0, 0, 0, 20, 1));
                Assert.Equal(Result.RESULT_ERR_BADREGION, results[1].rResult);

                // The same good descriptor now gets a no-decode result, and the image field ends
                // up null, so a failed capture keeps no earlier image.
                scanner.CaptureIQImage(new IntellImgDesc(1, 0, 0, 50, 20, 1));
                Assert.Equal(Result.RESULT_ERR_NODECODE, results[2].rResult);
                Assert.Null(image());
            }
        }
    }
}
