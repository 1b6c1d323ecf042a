using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using LANLETIX.DataCollection;
using LANLETIX.DataCollection.Decoding;
using LANLETIX.DataCollection.PDTDecoding;
using Xunit;

namespace Device.Tests
{
    public class DecodeControlTests
    {
        /// <summary>A decoding control as a program creates it: with its message window.</summary>
        class Scanner : DecodeControl
        {
            public readonly List<DecodeMsg> Results = new List<DecodeMsg>();
            public byte[] IQImage { get { return bIqData; } }

            public Scanner()
            {
                decodeWin = new LocalMsgWindow(this);
                DecodeEvent += (s, e) => Results.Add(e.DecodeMsg);
            }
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
            using (var scanner = new Scanner { CodeIDDisplay = true, AimIDDisplay = true, ModifierDisplay = true, AutoLEDs = true })
            {
                string log = NativeLog.During(() => { scanner.ScanBarcode(); scanner.ScanBarcode(); scanner.ScanBarcode(false); });

                Assert.Equal(3, scanner.Results.Count);
                Assert.Equal(Result.RESULT_SUCCESS, scanner.Results[0].rResult);
                Assert.Equal("4006381333931", scanner.Results[0].pchMessage);
                Assert.Equal("E", scanner.Results[0].chSymLetter);
                Assert.Equal("ITEM-7", scanner.Results[1].pchMessage);
                Assert.Equal(6, scanner.Results[1].nLength);
                Assert.Equal(Result.RESULT_ERR_NODECODE, scanner.Results[2].rResult);
                Assert.Null(scanner.Results[2].pchMessage);
                // the control shows the last barcode read with its code, aim and modifier, as asked
                Assert.Equal("ITEM-7\r\nCodeID: c\r\nAimID: C\r\nModifier: 0", scanner.Text);
                Assert.Contains("pdtdevice: SetLedStatus(DecodeFront, GREEN)", log);
                Assert.Contains("coredll: PlaySound(\".\\beep.wav\"", log);
                Assert.Contains("coredll: PlaySound(\".\\buzz.wav\"", log);
            }
        }

        [Fact]
        public void AsynchronousScanDeliversItsResultThroughTheMessageWindow()
        {
            ScanFile("A-1", "A-2");
            using (var scanner = new Scanner())
            {
                scanner.ScanBarcode(true);
                WaitFor(() => scanner.Results.Count > 0);
                Assert.Single(scanner.Results);
                Assert.Equal("A-1", scanner.Results[0].pchMessage);

                // A cancelled scan raises nothing and leaves the barcode for the next scan.
                scanner.ScanBarcode(true);
                scanner.CancelScanBarcode();
                WaitFor(() => false, 0.5);
                Assert.Single(scanner.Results);
                scanner.ScanBarcode();
                Assert.Equal("A-2", scanner.Results[1].pchMessage);
            }
        }

        [Fact]
        public void CaptureIQImageFillsTheRegionAndTheEngineGivesTheSensorSize()
        {
            ScanFile("IQ");
            using (var scanner = new Scanner())
            {
                scanner.CaptureIQImage(new IntellImgDesc(1, 0, 0, 50, 20, 1));
                Assert.Equal("IQ", scanner.Results[0].pchMessage);
                Assert.Equal(48 * 20, scanner.IQImage.Length);
                Assert.Contains((byte)0, scanner.IQImage);

                scanner.CaptureIQImage(new IntellImgDesc(1, 0, 0, 50, 20, 1));
                Assert.Equal(Result.RESULT_ERR_NODECODE, scanner.Results[1].rResult);
                Assert.Null(scanner.IQImage);
            }
            var sensor = new Rect();
            Assert.Equal(751, sensor.right);
            Assert.Equal(479, sensor.bottom);
            var props = new ImagerProperties();
            Assert.Equal((int)EngineID.IMAGER_IT5000_VGA_ENGINE, props.EngineID);
            Assert.Equal(480, props.NumberRows);
        }
    }
}
