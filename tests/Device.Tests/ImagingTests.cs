/*
 * Drives ImageControl through connecting with a profile file, capturing, saving and reloading,
 * pixel processing, copying, scrolling and painting. Connected writes a two-profile file, gives
 * the control a 640 × 480 image and connects it, and Close disconnects and disposes it in each
 * test's finally block. Results are checked in two ways. One is the order of calls in the native
 * log captured by NativeLog. The other is the grey level of pixels in a BMP that Saved writes and
 * reads back. Capture must come before any processing, because the processing tests compare
 * against a captured image.
 */
using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using LANLETIX.DataCollection.Imaging;
using LANLETIX.DataCollection.WinCE.Imaging;
using Xunit;
using ColorDepth = LANLETIX.DataCollection.Imaging.ColorDepth;

namespace Device.Tests
{
    public class ImagingTests
    {
        /// <summary>
        /// One shared path in the temp folder. Connected rewrites the file each time, so every test
        /// starts with the same two profiles.
        /// </summary>
        static readonly string Profiles = Path.Combine(Path.GetTempPath(), "ImagingTests.exm");
        const int W = 640, H = 480;

        /// <summary>
        /// A control connected with the "Normal" profile. Off the device the control makes no image
        /// buffer of its own, so it is handed one of the size the device gives it.
        /// </summary>
        static ImageControl Connected()
        {
            // One profile name per line. Connect looks the Profile up in this file, and
            // ProfileList returns these lines.
            File.WriteAllLines(Profiles, new[] { "Normal", "Outdoor" });
            var control = new ImageControl { ConfigFilePath = Profiles };
            nint buffer = ImageDefs.imgCreateHDIBExt(W, H, 255, 8);
            // The control keeps its own copy, so the test's buffer can be freed at once.
            control.CopyImage(buffer);
            ImageDefs.imgUnloadHDIB(buffer);
            control.Connect();
            return control;
        }

        static void Close(ImageControl control)
        {
            // Some tests disconnect on their own, so Disconnect is only called while still
            // connected.
            if (control.Connected) control.Disconnect();
            control.Dispose();
        }

        static void Capture(ImageControl control)
        {
            // Switching capture on and then off makes one capture. The capture test's log shows a
            // preview frame during capture and a full frame after the stop.
            control.EnableCapture = true;
            control.EnableCapture = false;
        }

        static Bitmap Saved(ImageControl control)
        {
            // A fresh name per call, so several saved images can be open at once in one test.
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".bmp");
            control.SaveFile(file, SaveFormat.SF_BMP, 100);
            // The bitmap is built from an in-memory copy of the bytes, so it holds no lock on the
            // file and the file can be deleted straight away.
            var bitmap = new Bitmap(new MemoryStream(File.ReadAllBytes(file)));
            File.Delete(file);
            return bitmap;
        }

        /// <summary>
        /// Only the red channel is compared. The expected values are all grey levels from 0 to 255.
        /// </summary>
        static int Grey(Bitmap b, int x, int y) { return b.GetPixel(x, y).R; }

        [Fact]
        public void ConnectUsesTheProfileAndAProfileChangeReconnects()
        {
            var control = Connected();
            try
            {
                Assert.True(control.Connected);
                // Changing the profile while connected reconnects: the camera is uninitialized
                // before it is initialized again with the file path and the new name.
                string log = NativeLog.During(() => control.Profile = "Outdoor");
                int off = log.IndexOf("imgUninitCamera() = 0");
                Assert.True(off >= 0 && log.IndexOf("\"" + Profiles + "\", \"Outdoor\", 0) = 0") > off, log);
                Assert.Equal(new[] { "Normal", "Outdoor" }, control.ProfileList);
                control.Disconnect();
                Assert.False(control.Connected);

                // Setting an unknown profile while disconnected does not throw. The lookup only
                // fails in Connect, which then leaves the control disconnected.
                control.Profile = "Night";
                var e = Assert.Throws<ImageException>(() => control.Connect());
                Assert.Equal(ImgResult.imgErrorProfileNotFound, e.ResultCode);
                Assert.Equal("Profile 'Night' not found in " + Profiles, e.Message);
                Assert.False(control.Connected);
            }
            finally { Close(control); }
        }

        [Fact]
        public void CaptureTakesAFullImageAndRaisesImageEvent()
        {
            var control = Connected();
            try
            {
                int events = 0;
                control.ImageEvent += (s, e) => events++;
                string log = NativeLog.During(() =>
                {
                    control.EnableCapture = true;
                    Assert.True(control.EnableCapture);
                    control.EnableCapture = false;
                });
                Assert.False(control.EnableCapture);
                Assert.Equal(1, events);
                // The required order is start, preview frame, stop, full frame. StretchBlt must
                // come after the full frame, which shows the full image being drawn after capture
                // ends.
                int start = log.IndexOf("imgStartCapture() = 0"), preview = log.IndexOf(", preview) = 0");
                int stop = log.IndexOf("imgStopCapture() = 0"), full = log.IndexOf(", full) = 0");
                Assert.True(start >= 0 && preview > start && stop > preview && full > stop, log);
                Assert.Contains("StretchBlt(", log.Substring(full));

                using (var image = Saved(control))
                {
                    Assert.Equal(new Size(W, H), image.Size);
                    // The captured image is dark at the top-left and bright at the bottom-right.
                    // Later tests rely on this gradient to tell orientations apart.
                    Assert.Equal(0, Grey(image, 10, 10));
                    Assert.Equal(255, Grey(image, W - 10, H - 10));
                }
            }
            finally { Close(control); }
        }

        [Fact]
        public void ACaptureSavedAndLoadedAgainKeepsItsSize()
        {
            var control = Connected();
            string png = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".png");
            try
            {
                Capture(control);
                // Saves the full 640 × 480 capture before cropping, so the reload below can show
                // the size coming back.
                control.SaveFile(png, SaveFormat.SF_PNG, 100);
                control.CropImage(0, 0, 100, 50);
                Assert.Equal(100, ImageDefs.imgWidth(control.ImageHandle));

                nint before = control.ImageHandle;
                // Loading replaces the image with a new handle and frees the old one, which is why
                // the old handle no longer tests as valid.
                control.LoadFile(png, SaveFormat.SF_PNG);
                Assert.NotEqual(before, control.ImageHandle);
                Assert.NotEqual(ImgResult.imgOk, ImageDefs.imgHDIBIsValid(before));
                using (var image = Saved(control))
                {
                    Assert.Equal(new Size(W, H), image.Size);
                }

                // A failed load throws InvalidDIB and keeps the current image, still 640 pixels
                // wide from the reload.
                var e = Assert.Throws<ImageException>(() => control.LoadFile(png + ".missing", SaveFormat.SF_JPG));
                Assert.Equal(ImgResult.imgErrorInvalidDIB, e.ResultCode);
                Assert.Equal(W, ImageDefs.imgWidth(control.ImageHandle));
            }
            finally { Close(control); File.Delete(png); }
        }

        [Fact]
        public void InvertFlipAndCropChangeTheSavedPixels()
        {
            var control = Connected();
            try
            {
                Capture(control);
                using (var captured = Saved(control))
                {
                    // Inverting maps each grey level g to 255 − g. For example, a captured 0
                    // becomes 255.
                    control.InvertImage();
                    using (var inverted = Saved(control))
                    {
                        foreach (var p in new[] { new Point(10, 10), new Point(320, 240), new Point(600, 200), new Point(630, 470) })
                            Assert.Equal(255 - Grey(captured, p.X, p.Y), Grey(inverted, p.X, p.Y));
                    }

                    // HORIZONTAL turns the image over its horizontal axis, VERTICAL over its vertical axis
                    control.FlipImage(FlipMode.HORIZONTAL);
                    // After both flips, together a half turn, the pixel at (x, y) moves to (W−1−x,
                    // H−1−y). It is still inverted from the step above.
                    control.FlipImage(FlipMode.MIRROR_REFLECT);
                    using (var flipped = Saved(control))
                    {
                        foreach (var p in new[] { new Point(10, 10), new Point(200, 100), new Point(600, 400) })
                            Assert.Equal(255 - Grey(captured, p.X, p.Y), Grey(flipped, W - 1 - p.X, H - 1 - p.Y));
                    }

                    // The crop starts at (100, 50) and is 200 × 100. Cropped (0, 0) is flipped
                    // (100, 50), which came from captured (539, 429). Cropped (199, 99) is flipped
                    // (299, 149), from captured (340, 330).
                    control.CropImage(100, 50, 200, 100);
                    using (var cropped = Saved(control))
                    {
                        Assert.Equal(new Size(200, 100), cropped.Size);
                        Assert.Equal(255 - Grey(captured, W - 1 - 100, H - 1 - 50), Grey(cropped, 0, 0));
                        Assert.Equal(255 - Grey(captured, W - 1 - 299, H - 1 - 149), Grey(cropped, 199, 99));
                    }
                }
            }
            finally { Close(control); }
        }

        [Fact]
        public void BadParametersAndProcessingWhileCapturingRaiseImageException()
        {
            var control = Connected();
            try
            {
                Capture(control);
                // Out-of-range levels are refused with InvalidParm instead of being clamped:
                // brightness 101 and a resize to 4.
                Assert.Equal(ImgResult.imgErrorInvalidParm, Assert.Throws<ImageException>(() => control.AdjustBrightness(101)).ResultCode);
                Assert.Equal(ImgResult.imgErrorInvalidParm, Assert.Throws<ImageException>(() => control.ResizeImage(4)).ResultCode);
                // a crop past the image's edge is refused by the library
                var crop = Assert.Throws<ImageException>(() => control.CropImage(600, 0, 100, 10));
                Assert.Equal(ImgResult.imgErrorInvalidParm, crop.ResultCode);
                Assert.Equal("Invalid parameter", crop.Message);
                // Enum values that are not defined, cast from 7, are refused as well.
                Assert.Equal(ImgResult.imgErrorInvalidParm, Assert.Throws<ImageException>(() => control.DitherImage((DitherMode)7)).ResultCode);
                Assert.Equal(ImgResult.imgErrorInvalidParm, Assert.Throws<ImageException>(() => control.FlipImage((FlipMode)7)).ResultCode);

                control.EnableCapture = true;
                try
                {
                    // While capture is on, processing and display calls are refused with
                    // AlreadyCapturing. The finally block turns capture off so Close can
                    // disconnect.
                    Assert.Equal(ImgResult.imgErrorAlreadyCapturing, Assert.Throws<ImageException>(() => control.InvertImage()).ResultCode);
                    Assert.Equal(ImgResult.imgErrorAlreadyCapturing, Assert.Throws<ImageException>(() => control.DitherImage(DitherMode.DM_DITHER2)).ResultCode);
                    Assert.Equal(ImgResult.imgErrorAlreadyCapturing, Assert.Throws<ImageException>(() => control.DisplayImage(new byte[W * H], W, H, 1)).ResultCode);
                }
                finally { control.EnableCapture = false; }
            }
            finally { Close(control); }
        }

        [Fact]
        public void ProcessingCallsChangeThePixelsAsTheirLevelsSay()
        {
            var control = Connected();
            try
            {
                Capture(control);
                // A brightness of 0 turns even an all-white image black at the centre.
                control.ClearImage(Color.White);
                control.AdjustBrightness(0);
                using (var image = Saved(control)) Assert.Equal(0, Grey(image, 320, 240));

                Capture(control);
                control.AdjustThreshold(128);
                // With a threshold of 128 and two colours the image is 1 bit per pixel. The dark
                // left side (x 200) becomes 0 and the bright right side (x 440) becomes 255.
                control.SetColorDepth(ColorDepth.COLORS_2);
                Assert.Equal(ColorDepth.COLORS_2, control.GetColorDepth());
                Assert.Equal(1, control.GetImageBitCount());
                using (var image = Saved(control))
                {
                    Assert.Equal(0, Grey(image, 200, 240));
                    Assert.Equal(255, Grey(image, 440, 240));
                }

                // A 50 percent resize halves the width, 640 to 320.
                control.ResizeImage(50);
                Assert.Equal(W / 2, ImageDefs.imgWidth(control.ImageHandle));
                control.OverlayWithBuffer("TEST", ImgAlignment.overlayBottom, 13, RasterOp.SRCCOPY);
                // The text overlaid at the bottom leaves a black pixel at (318, 239), next to the
                // bottom-right corner of the halved 320 × 240 image.
                using (var image = Saved(control)) Assert.Equal(0, Grey(image, W / 2 - 2, H / 2 - 1));
            }
            finally { Close(control); }
        }

        [Fact]
        public void DisplayImageShowsTheBytesFirstRowAtTheTop()
        {
            var control = Connected();
            try
            {
                byte[] data = new byte[64 * 48];
                // The first 64 bytes stay 0 and every later byte is 200.
                for (int i = 64; i < data.Length; i++) data[i] = 200;
                // With the arguments 32, 24 and 2 the saved image is 64 × 48 (checked below).
                control.DisplayImage(data, 32, 24, 2);
                using (var image = Saved(control))
                {
                    Assert.Equal(new Size(64, 48), image.Size);
                    // The top row is 0 and the bottom row is 200, so the bytes are laid out
                    // top-down, not bottom-up as in a DIB.
                    Assert.Equal(0, Grey(image, 5, 0));
                    Assert.Equal(200, Grey(image, 5, 47));
                }
            }
            finally { Close(control); }
        }

        [Fact]
        public void CopyImageGivesAnIndependentImage()
        {
            var control = Connected();
            nint copy = IntPtr.Zero;
            try
            {
                Capture(control);
                // The ref overload makes a new image in copy. The test owns it and frees it in
                // finally.
                control.CopyImage(ref copy, control.ImageHandle);
                Assert.NotEqual(control.ImageHandle, copy);
                control.InvertImage();
                // Copying the uninverted copy back undoes the invert, so pixel (10, 10) is 0
                // again, as it was after capture.
                control.CopyImage(copy);
                // copying its own image keeps it
                control.CopyImage(control.ImageHandle);
                using (var image = Saved(control)) Assert.Equal(0, Grey(image, 10, 10));

                // A zero handle is refused with InvalidDIB.
                var e = Assert.Throws<ImageException>(() => control.CopyImage(IntPtr.Zero));
                Assert.Equal(ImgResult.imgErrorInvalidDIB, e.ResultCode);
            }
            finally { ImageDefs.imgUnloadHDIB(copy); Close(control); }
        }

        [Fact]
        public void BitmapInfoGivesItsPalettesAddressAndPaddedRows()
        {
            // BITMAPINFO is not public, so it is reached through reflection and built with (50,
            // 20, 256).
            Type type = typeof(ImageBase).Assembly.GetType("LANLETIX.DataCollection.Imaging.BITMAPINFO");
            object info = Activator.CreateInstance(type, 50, 20, 256);
            // The palette is unmanaged memory owned by the caller, which is why the test frees it
            // with FreeHGlobal.
            IntPtr palette = (IntPtr)type.GetField("bmiColors").GetValue(info);
            Assert.NotEqual(IntPtr.Zero, palette);
            // Entry 200 of the palette, at 4 bytes per entry, holds 200 in its byte at offset 2,
            // consistent with a grey ramp.
            Assert.Equal(200, Marshal.ReadByte(palette, 200 * 4 + 2));
            Marshal.FreeHGlobal(palette);
            // rows 50 pixels wide are padded to 52 bytes
            object header = type.GetField("bmiHeader").GetValue(info);
            // DIB rows are padded to 4-byte multiples, so 50 becomes 52 and 52 × 20 = 1040. The
            // field is unsigned, so the expected value is too.
            Assert.Equal(52u * 20, header.GetType().GetField("biSizeImage").GetValue(header));
        }

        /// <summary>
        /// Exposes the protected scrollbars and mouse-move handling so a drag can be simulated
        /// without a real mouse.
        /// </summary>
        class Dragged : ImageControl
        {
            public ScrollBar H { get { return hScrollbar; } }
            public ScrollBar V { get { return vScrollbar; } }
            public void MoveTo(int x, int y) { OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, x, y, 0)); }
        }

        [Fact]
        public void DraggingPastTheImageStopsAtTheScrollRange()
        {
            using (var control = new Dragged { Bounds = new Rectangle(0, 0, 320, 240) })
            {
                // A drag far to the lower right moves both scrollbars to their minimum, and a drag
                // to the upper left moves them to their maximum. The values stop at the range
                // limits in both directions.
                control.MoveTo(5000, 5000);
                Assert.Equal(control.H.Minimum, control.H.Value);
                Assert.Equal(control.V.Minimum, control.V.Value);
                control.MoveTo(-5000, -5000);
                Assert.Equal(control.H.Maximum, control.H.Value);
                Assert.Equal(control.V.Maximum, control.V.Value);
            }
        }

        [Fact]
        public void ControlPaintsInAWindow()
        {
            using (var form = new Form { ClientSize = new Size(330, 250) })
            using (var control = new ImageControl { Bounds = new Rectangle(5, 5, 320, 240) })
            {
                form.Controls.Add(control);
                form.Show();
                Application.DoEvents();
                using (var shot = new Bitmap(320, 240))
                {
                    control.DrawToBitmap(shot, new Rectangle(0, 0, 320, 240));
                    // The control paints its corner black and the inside at grey level 0xD0 (208).
                    Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(0, 0).ToArgb());
                    Assert.Equal(0xD0, shot.GetPixel(100, 100).R);
                }
                form.Close();
            }
            // the disposed control's graphics object is finalized without its device context out
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }
    }
}
