using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using LANLETIX.DataCollection.Decoding;
using LANLETIX.DataCollection.PDTDecoding;
using Xunit;

namespace Device.Tests
{
    public class DecodeControlTests
    {
        readonly List<DecodeMsg> results = new List<DecodeMsg>();

        void Decoded(object sender, DecodeEventArgs e)
        {
            results.Add(e.DecodeMsg);
        }

        static void ScanFile(params string[] barcodes)
        {
            string file = Path.GetTempFileName();
            File.WriteAllLines(file, barcodes);
            Environment.SetEnvironmentVariable("LANLETIX_SCANS", file);
        }

        static void WaitFor(Func<bool> done, double seconds = 5)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!done() && DateTime.Now < end)
            {
                Application.DoEvents();
            }
        }

        [Fact]
        public void BlockingScanReturnsTheBarcodesInOrderThenNoDecode()
        {
            ScanFile("4006381333931", "ITEM-7");
            using (var scanner = new DecodeControl { CodeIDDisplay = true, AimIDDisplay = true, ModifierDisplay = true, AutoLEDs = true, VirtualKeyMode = true })
            {
                scanner.DecodeEvent += Decoded;
                string log = NativeLog.During(() => { scanner.ScanBarcode(); scanner.ScanBarcode(); scanner.ScanBarcode(false); });

                Assert.Equal(3, results.Count);
                Assert.Equal(Result.RESULT_SUCCESS, results[0].rResult);
                Assert.Equal("4006381333931", results[0].pchMessage);
                Assert.Equal("E", results[0].chSymLetter);
                Assert.Equal("ITEM-7", results[1].pchMessage);
                Assert.Equal(6, results[1].nLength);
                Assert.Equal(Result.RESULT_ERR_NODECODE, results[2].rResult);
                Assert.Null(results[2].pchMessage);
                // the control shows the last barcode read with its code, aim and modifier, as asked
                Assert.Equal("ITEM-7\r\nCodeID: c\r\nAimID: C\r\nModifier: 0", scanner.Text);
                Assert.Contains("pdtdevice: SetLedStatus(DecodeFront, GREEN)", log);
                Assert.Contains("coredll: PlaySound(\".\\beep.wav\"", log);
                Assert.Contains("coredll: PlaySound(\".\\buzz.wav\"", log);
                // typed into the focused window, as key presses
                Assert.Contains("coredll: keybd_event(vk 52, down)", log);
            }
        }

        [Fact]
        public void AsynchronousScanDeliversItsResultThroughTheMessageWindow()
        {
            ScanFile("A-1", "A-2");
            using (var scanner = new DecodeControl())
            {
                scanner.DecodeEvent += Decoded;
                scanner.ScanBarcode(true);
                WaitFor(() => results.Count > 0);
                Assert.Single(results);
                Assert.Equal("A-1", results[0].pchMessage);

                // A cancelled scan raises nothing and leaves the barcode for the next scan.
                scanner.ScanBarcode(true);
                scanner.CancelScanBarcode();
                WaitFor(() => false, 0.5);
                Assert.Single(results);
                scanner.ScanBarcode();
                Assert.Equal("A-2", results[1].pchMessage);
            }
        }

        [Fact]
        public void CaptureIQImageFillsTheRegion()
        {
            ScanFile("IQ");
            using (var scanner = new DecodeControl())
            {
                scanner.DecodeEvent += Decoded;
                Func<byte[]> image = () => (byte[])typeof(DecodeBase).GetField("bIqData", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(scanner);
                scanner.CaptureIQImage(new IntellImgDesc(1, 0, 0, 50, 20, 1));
                Assert.Equal("IQ", results[0].pchMessage);
                Assert.Equal(48 * 20, image().Length);
                Assert.Contains((byte)0, image());

                scanner.CaptureIQImage(new IntellImgDesc(1, 0, 0, 50, 20, 1));
                Assert.Equal(Result.RESULT_ERR_NODECODE, results[1].rResult);
                Assert.Null(image());
            }
        }
    }
}
