/*
 * Declares the imaging library's camera, image and processing functions, plus the coredll memory
 * and GDI calls the image control draws with. Images travel as HDIB handles of type nint.
 * imgCreateHDIBExt, imgCreateCopyHDIB and the imgLoad functions return one, and imgUnloadHDIB
 * releases it, as ImageJob does with the empty 640 x 480 image it hands the control. The control
 * stores ImgResult codes in LastErrorCode or imgResult. SetConstraints is the only method with a
 * body.
 */
using System;
using System.Runtime.InteropServices;

namespace LANLETIX.DataCollection.Imaging
{
    /// <summary>
    /// The functions of the device's imaging library and the Windows CE drawing and memory
    /// functions the image control uses. An HDIB is the library's handle of an image.
    /// </summary>
    public static class ImageDefs
    {
        /// <summary>
        /// Imaging functions come from ImageDll and Windows CE system calls from CoreDll.
        /// </summary>
        private const string ImageDll = "imager.dll";
        private const string CoreDll = "coredll.dll";

        // ** camera ** //
        [DllImport(ImageDll)] public static extern ImgResult imgInitCamera(string configFilePath, string profile, ref uint configID);
        [DllImport(ImageDll)] public static extern ImgResult imgUninitCamera();
        /// <summary>
        /// ImageControl.EnableCapture calls imgStartCapture, then imgCaptureImage with imgPreview
        /// on each 10 ms timer tick. On stop it calls imgStopCapture, followed by one imgFull
        /// capture into the same HDIB.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgStartCapture();
        [DllImport(ImageDll)] public static extern ImgResult imgStopCapture();
        [DllImport(ImageDll)] public static extern ImgResult imgCaptureImage(nint hdib, ImgCaptureType captureType);
        /// <summary>
        /// ProfileList sizes the buffer as 100 slots of 260 UTF-16 characters, 52,000 bytes, and
        /// uses the returned int as the count of filled slots.
        /// </summary>
        [DllImport(ImageDll)] public static extern int imgGetProfileList(string configFilePath, [Out] byte[] buffer, int bufferBytes);
        /// <summary>
        /// ImagerTypes defines Nonexistent (0) for no imager attached or detected.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImagerTypes imgGetImagerType();
        /// <summary>
        /// Each Get function reports through its ref parameter, and each Set function takes the new
        /// value; both kinds return an ImgResult.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgGetAimer(ref bool state);
        [DllImport(ImageDll)] public static extern ImgResult imgSetAimer(bool state);
        [DllImport(ImageDll)] public static extern ImgResult imgGetIllumination(ref bool state);
        [DllImport(ImageDll)] public static extern ImgResult imgSetIllumination(bool state);
        [DllImport(ImageDll)] public static extern ImgResult imgGetExposureMode(ref int mode);
        [DllImport(ImageDll)] public static extern ImgResult imgSetExposureMode(int mode);
        /// <summary>
        /// [In, Out] lets the library's writes come back into the caller's array, while [In] on the
        /// Set call sends the array one way only.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgGetExposureSettings([In, Out] int[] settings, int bytes);
        [DllImport(ImageDll)] public static extern ImgResult imgSetExposureSettings([In] int[] settings, int bytes);
        /// <summary>
        /// The on flag is an int, not a bool, and imgDbgOutLogfile (1) is the only ImgDebugOut
        /// value defined.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgConfigDebug(int on, int level, ImgDebugOut output);

        // ** images ** //
        [DllImport(ImageDll)] public static extern nint imgCreateHDIBExt(int width, int height, int colors, int bitCount);
        /// <summary>
        /// This takes an existing handle with the same size and colour arguments as
        /// imgCreateHDIBExt, but returns an ImgResult rather than a new handle.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgRecreateHDIBExt(nint hdib, int width, int height, int colors, int bitCount);
        [DllImport(ImageDll)] public static extern nint imgCreateCopyHDIB(nint hdib);
        [DllImport(ImageDll)] public static extern ImgResult imgUnloadHDIB(nint hdib);
        [DllImport(ImageDll)] public static extern ImgResult imgHDIBIsValid(nint hdib);
        [DllImport(ImageDll)] public static extern nint imgBitsPtr(nint hdib);
        [DllImport(ImageDll)] public static extern nint imgBitmapHandle(nint hdib);
        /// <summary>
        /// ImageJob reads these after cropping to print the size of the saved image.
        /// </summary>
        [DllImport(ImageDll)] public static extern int imgWidth(nint hdib);
        [DllImport(ImageDll)] public static extern int imgHeight(nint hdib);
        [DllImport(ImageDll)] public static extern int imgNumColors(nint hdib);
        [DllImport(ImageDll)] public static extern int imgBitCount(nint hdib);
        [DllImport(ImageDll)] public static extern nint imgLoadBMP(string fileName);
        [DllImport(ImageDll)] public static extern nint imgLoadJPG(string fileName);
        [DllImport(ImageDll)] public static extern nint imgLoadPNG(string fileName);
        /// <summary>
        /// Among the Save functions, only imgSaveJPG takes a quality argument.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgSaveBMP(nint hdib, string fileName);
        [DllImport(ImageDll)] public static extern ImgResult imgSaveJPG(nint hdib, string fileName, int quality);
        [DllImport(ImageDll)] public static extern ImgResult imgSavePNG(nint hdib, string fileName);

        // ** processing ** //
        [DllImport(ImageDll)] public static extern ImgResult imgBrightness(nint hdib, int level);
        /// <summary>
        /// The processing calls return no new handle, so their result lands in the handle passed
        /// in.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgContrast(nint hdib, int level);
        [DllImport(ImageDll)] public static extern ImgResult imgThreshold(nint hdib, int threshold);
        [DllImport(ImageDll)] public static extern ImgResult imgInvert(nint hdib);
        [DllImport(ImageDll)] public static extern ImgResult imgClear(nint hdib, int color);
        [DllImport(ImageDll)] public static extern ImgResult imgFlipHorizontal(nint hdib);
        [DllImport(ImageDll)] public static extern ImgResult imgFlipVertical(nint hdib);
        /// <summary>
        /// The arguments are unsigned. ImageJob's CropImage(0, 0, 480, 360) keeps the top left 480
        /// x 360 of a 640 x 480 capture.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgCrop(nint hdib, uint x, uint y, uint width, uint height);
        [DllImport(ImageDll)] public static extern ImgResult imgScale(nint hdib, int percent);
        [DllImport(ImageDll)] public static extern ImgResult imgHistogramStretch(nint hdib);
        [DllImport(ImageDll)] public static extern ImgResult imgGammaCorrection(nint hdib, int gammaLow, int gammaHigh);
        /// <summary>
        /// colors is a count such as the ColorDepth values 2, 16 or 256.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgConvert(nint hdib, int colors);
        [DllImport(ImageDll)] public static extern ImgResult imgDither2Color(nint hdib);
        [DllImport(ImageDll)] public static extern ImgResult imgDither16Color(nint hdib);
        [DllImport(ImageDll)] public static extern ImgResult imgAverage(nint hdib);
        /// <summary>
        /// rank picks 0 to 8 within a 3 x 3 neighbourhood sorted by grey level, as FilterRank
        /// describes.
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgRankFilter(nint hdib, int rank);
        [DllImport(ImageDll)] public static extern ImgResult imgSharpen(nint hdib, int divide);
        [DllImport(ImageDll)] public static extern ImgResult imgDespeckle(nint hdib, uint threshold, int color);
        [DllImport(ImageDll)] public static extern ImgResult imgInfinityFilter(nint hdib);
        /// <summary>
        /// ImageJob's caption passes overlayBottom, 16 and SRCCOPY (0x00CC0020).
        /// </summary>
        [DllImport(ImageDll)] public static extern ImgResult imgOverlayBuffer(nint hdib, string text, ImgAlignment alignment, int fontHeight, RasterOp rasterOp);
        [DllImport(ImageDll)] public static extern ImgResult imgOverlayTimeDate(nint hdib, ImgAlignment alignment, int fontHeight, RasterOp rasterOp);

        // ** Windows CE memory and drawing ** //
        [DllImport(CoreDll)] public static extern nint LocalAlloc(uint flags, uint bytes);
        /// <summary>
        /// LocalFree takes a handle that LocalAlloc returned.
        /// </summary>
        [DllImport(CoreDll)] public static extern nint LocalFree(nint hMem);
        [DllImport(CoreDll)] public static extern nint CreateCompatibleDC(nint hdc);
        [DllImport(CoreDll)] public static extern bool DeleteDC(nint hdc);
        [DllImport(CoreDll)] public static extern nint CreateCompatibleBitmap(nint hdc, int width, int height);
        [DllImport(CoreDll)] public static extern nint CreateSolidBrush(uint color);
        [DllImport(CoreDll)] public static extern nint CreatePen(int style, int width, uint color);
        /// <summary>
        /// SelectObject returns the previously selected object. OnResize selects that object back
        /// into the frame buffer DC before DeleteObject frees the old bitmap.
        /// </summary>
        [DllImport(CoreDll)] public static extern nint SelectObject(nint hdc, nint hObject);
        [DllImport(CoreDll)] public static extern bool DeleteObject(nint hObject);
        [DllImport(CoreDll)] public static extern bool Rectangle(nint hdc, int left, int top, int right, int bottom);
        /// <summary>
        /// BitBlt copies one to one, while StretchBlt scales the source rectangle to the
        /// destination; both take a RasterOp such as SRCCOPY.
        /// </summary>
        [DllImport(CoreDll)] public static extern bool BitBlt(nint hdcDest, int x, int y, int width, int height,
            nint hdcSrc, int xSrc, int ySrc, RasterOp rop);
        [DllImport(CoreDll)] public static extern bool StretchBlt(nint hdcDest, int x, int y, int width, int height,
            nint hdcSrc, int xSrc, int ySrc, int widthSrc, int heightSrc, RasterOp rop);

        /// <summary>
        /// The value an exposure setting is sent with. No setting of this library names a range,
        /// so the value passes unchanged.
        /// </summary>
        public static int SetConstraints(ImgExposureField field, int val)
        {
            // field is never read, so a call with 300 returns 300 for any field.
            return val;
        }
    }
}
