using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Security.Permissions;
using System.Runtime.InteropServices;
using LANLETIX.DataCollection.WinCE.Common;
using LANLETIX.Logger;

namespace LANLETIX.DataCollection.Imaging
{
    #region ImageBase
    /// <summary>
    /// Represents the base class for the Dolphin Image control providing access to 
    /// Dolphin's ImagingAPI supporting: imaging operations, capture, decode and I/O.
    /// </summary>
    public abstract class ImageBase : Control 
    {
        #region Member Variables
        private IComponent components;

        private nint workArea = IntPtr.Zero;

        private string configFilePath = "/IPSM/ImagingProfiles.exm";
        private string profile = "Normal";

        protected VScrollBar vScrollbar = new System.Windows.Forms.VScrollBar();
        protected HScrollBar hScrollbar = new System.Windows.Forms.HScrollBar();
        protected nint hDIB = IntPtr.Zero;
        protected uint nBorderWidth = 1;
        protected ScrollBarsEnum scrollBars = ScrollBarsEnum.Auto;
        protected double fZoomValue = 100;
        protected Rectangle imageRect = new Rectangle();
        protected Brush blackBrush = new SolidBrush(Color.Black);
        protected nint framebufImage = IntPtr.Zero;
        protected nint framebufOldImage = IntPtr.Zero;
        protected nint framebufGdsHdc = IntPtr.Zero;

        private bool bTraceMode = false;
        private bool bConnected = false;
        protected ImgResult imgResult;
        protected nint mainHwnd = IntPtr.Zero;
        protected nint mainHdc = IntPtr.Zero;
        protected Control savedFocus;
        protected Graphics mainGds;
        protected SizeModeEnum sizeMode;
        #endregion

        #region Constructor/Destructor
        /// <summary>
        /// Base control consructor
        /// </summary>
        public ImageBase()
        {
            mainGds = CreateGraphics();
            mainHwnd = this.Handle; 
            mainHdc = mainGds.GetHdc();

            this.Controls.Add(vScrollbar);
            this.Controls.Add(hScrollbar);
            vScrollbar.ValueChanged += new EventHandler(vScrollbar_ValueChanged);
            hScrollbar.ValueChanged += new EventHandler(hScrollbar_ValueChanged);

            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                // Only supported devices may create the control. Any other WinCE device throws
                // before unmanaged resources are allocated.
                if (!WinAPI.IsValidDevice())
	            {
		            throw new ImageException(ImgResult.imgErrorUnknown, "Image control detected UNSUPPORTED DEVICE");
	            }
                // The 128-byte block is the scratch area that ConvertToCDouble uses to reinterpret
                // a double as two ints.
                workArea = ImageDefs.LocalAlloc(64, 128);
                framebufGdsHdc = ImageDefs.CreateCompatibleDC(mainHdc);
            }
        }

        /// <summary>
        /// Base control finalizer
        /// </summary>
        ~ImageBase()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// This method is overriden to clean up any resources being used
        /// </summary>
        /// <param name="disposing">
        /// true when called from Dispose, false when called from the finalizer
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if(components != null) 
                {
                    components.Dispose();
                }
                // The device context taken in the constructor goes back before its graphics object.
                if (mainGds != null)
                {
                    mainGds.ReleaseHdc(mainHdc);
                    mainGds.Dispose();
                    mainGds = null;
                }

                // The trace is static, so disposing any one instance closes the trace shared by
                // all of them.
                if (trace != null)
                    trace.Close();

                // Suppress finalization because we are unloading now
                GC.SuppressFinalize(this);
            }

            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                if (hDIB != IntPtr.Zero)
                {
                    ImageDefs.imgUnloadHDIB(hDIB);
                    hDIB = IntPtr.Zero;
                }
                if (workArea != IntPtr.Zero)
                {
                    ImageDefs.LocalFree(workArea);
                    workArea = IntPtr.Zero;
                }
                if (framebufGdsHdc != IntPtr.Zero)
                {
                    ImageDefs.DeleteDC(framebufGdsHdc);
                    framebufGdsHdc = IntPtr.Zero;
                }
                // Disconnect can throw through LastErrorCode. When that happens base.Dispose is
                // not reached, including when this runs from the finalizer.
                if (this.Connected)
                {
                    Disconnect();
                }

            }
            base.Dispose(disposing);
        }

        #endregion

        #region Methods

        // ** protected methods ** //

        /// <summary>
        /// Clear Frame buffer
        /// </summary>
        protected void ClearFramebuffer()
        {
            nint newBrush;
            nint oldBrush;
            nint newPen;
            nint oldPen;

            // A COLORREF is laid out as 0x00BBGGRR, so blue goes in the high byte and red in the
            // low byte.
            newBrush = ImageDefs.CreateSolidBrush((uint)(BackColor.B<<16| BackColor.G<<8| BackColor.R));
            oldBrush = ImageDefs.SelectObject(framebufGdsHdc, newBrush);

            // The pen is selected so the Rectangle outline does not draw a visible border around
            // the filled area.
            newPen = ImageDefs.CreatePen(5, 0, 0);
            oldPen = ImageDefs.SelectObject(framebufGdsHdc, newPen);
            
            ImageDefs.Rectangle(framebufGdsHdc, 0, 0, imageRect.Width, imageRect.Height);

            // The original brush and pen are selected back into the DC before the new ones are
            // deleted. A GDI object cannot be deleted while it is still selected into a DC.
            ImageDefs.SelectObject(framebufGdsHdc, oldBrush);
            ImageDefs.DeleteObject(newBrush);
            newBrush = IntPtr.Zero;

            ImageDefs.SelectObject(framebufGdsHdc, oldPen);
            ImageDefs.DeleteObject(newPen);
            newPen = IntPtr.Zero;
        }

        /// <summary>
        /// Display Image
        /// </summary>
        /// <param name="paintGds"></param>
        /// <param name="paintHdc"></param>
        protected void DisplayImage(Graphics paintGds, nint paintHdc)
        {
            nint hMemoryDC = ImageDefs.CreateCompatibleDC(paintHdc);
            nint oldHbmp = ImageDefs.SelectObject(hMemoryDC, ImageDefs.imgBitmapHandle(hDIB));
            
            if (sizeMode == SizeModeEnum.StretchImage)
            {
                ImageDefs.StretchBlt(paintHdc, imageRect.Left, imageRect.Top, imageRect.Width, imageRect.Height, hMemoryDC, 0, 0, ImageDefs.imgWidth(hDIB), ImageDefs.imgHeight(hDIB), RasterOp.SRCCOPY);
            }
            else // (sizeMode == SizeModeEnum.Zoom || sizeMode == SizeModeEnum.Normal || sizeMode == SizeModeEnum.CenterImage)
            {
                double imageWidth = imageRect.Width;
                double imageHeight = imageRect.Height;
                // At zoom 200 the source rectangle is half the display size, so it is magnified
                // 2x. At zoom 50 it is twice the display size.
                imageWidth *= 100.0/ZoomValue;  // calculate the size of the image we need to grab
                imageHeight *= 100.0/ZoomValue;
                if (EnableCapture)
                {
                    // While capturing, the source rectangle is scaled by the preview-to-full
                    // ratio. With 640/212, about 3.02, a 640-pixel-wide view at 100% grabs about
                    // 212 source pixels.
                    imageWidth /= (double)CaptureImageFullSize.Width/(double)CaptureImagePreviewSize.Width;
                    imageHeight /= (double)CaptureImageFullSize.Height/(double)CaptureImagePreviewSize.Height;
                }

                // The frame buffer is cleared first so that any area outside the source image
                // shows the back color and not stale pixels.
                ClearFramebuffer();

                if (sizeMode == SizeModeEnum.Normal)
                {
                    ImageDefs.StretchBlt(framebufGdsHdc, 0, 0, imageRect.Width, imageRect.Height, hMemoryDC, 0, 0, (int)Math.Round(imageWidth), (int)Math.Round(imageHeight), RasterOp.SRCCOPY);
                }
                else // sizeMode == SizeModeEnum.CenterImage || sizeMode == SizeModeEnum.Zoom)
                {
                    double hOffset;
                    double vOffset;
                    hOffset = hScrollbar.Value;
                    vOffset = vScrollbar.Value;
                    if (EnableCapture)
                    {
                        // The scrollbar values are in full-size coordinates, so they are scaled
                        // down to preview coordinates when capturing.
                        hOffset /= (double)CaptureImageFullSize.Width/(double)CaptureImagePreviewSize.Width;
                        vOffset /= (double)CaptureImageFullSize.Height/(double)CaptureImagePreviewSize.Height;
                    }
                    // The scrollbar value marks the centre of the view, so the source origin is
                    // that centre minus half the grabbed size. Near the edges the origin can be
                    // negative.
                    ImageDefs.StretchBlt(framebufGdsHdc, 0, 0, imageRect.Width, imageRect.Height, hMemoryDC, (int)Math.Round((hOffset-imageWidth/2)), (int)Math.Round((vOffset-imageHeight/2)), (int)Math.Round(imageWidth), (int)Math.Round(imageHeight), RasterOp.SRCCOPY);
                }

                // Drawing into the off-screen DC and copying it in one BitBlt keeps the clear and
                // the draw from showing as separate steps on screen.
                ImageDefs.BitBlt(paintHdc, imageRect.Left, imageRect.Top, imageRect.Width, imageRect.Height, framebufGdsHdc, 0, 0, RasterOp.SRCCOPY);
            }
            // The original bitmap is restored into the memory DC before the DC is deleted, so the
            // image bitmap stays owned by hDIB.
            ImageDefs.SelectObject(hMemoryDC, oldHbmp);
            ImageDefs.DeleteDC(hMemoryDC);
        }

        #region Event Handlers
        /// <summary>
        /// Manual Scroll Bar control
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void vScrollbar_ValueChanged(object sender, EventArgs e)
        {
            // Any scroll, whether from the user or from code, switches the control to Zoom mode,
            // because offsets only apply in Zoom and Centre drawing.
            this.sizeMode = SizeModeEnum.Zoom;
            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                DisplayImage(mainGds, mainHdc);
            }
        }
        private void hScrollbar_ValueChanged(object sender, EventArgs e)
        {
            this.sizeMode = SizeModeEnum.Zoom;
            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                DisplayImage(mainGds, mainHdc);
            }
        }
        #endregion

        /// <summary>
        /// Convert system Color to Dolphin color
        /// </summary>
        /// <param name="objColor"></param>
        /// <returns></returns>
        private int SysColorToDolphin(Color objColor)
        {
            // Only the low 24 bits (the RGB part of the ARGB value) are kept, so the alpha of the
            // color never changes the result.
            double val = (objColor.ToArgb() & 0xffffff);							//Mask off alpha
            // The 24-bit value is scaled linearly into [0,255]: white 0xFFFFFF gives 255, black
            // gives 0, and pure red 0xFF0000 gives about 254. This is a single scale over the
            // packed integer, not a brightness or luminance of the color.
            val = val * 255.0 / 16777215.0;  		                                //The Image DLL MUST have a value in range[0,255]
            return (int)Math.Round(val, 0);
        }


        /// <summary>
        /// Convert val to array type used by the dll to use variables configured for
        /// doubles.
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        protected int[] ConvertToCDouble(double val)
        {
            double[] szDouble = new double[1];
            szDouble[0] = val;
            //Copy .NET framework double to dll double format
            Marshal.Copy(szDouble, 0, workArea, 1);
            int[] temp = new int[2];			
            //copy the float 2/word array to an array the dll functions can use
            Marshal.Copy(workArea, temp, 0, 2); 
            return (temp);
        }
        
        /// <summary>
        /// Manage focus
        /// </summary>
        protected void CaptureFocus()
        {
            if (Parent.Focused)
                savedFocus = Parent;
            else
            {
                foreach (Control ctrl in Parent.Controls)
                {
                    if (ctrl.Focused)
                    {
                        savedFocus = ctrl;
                        break;
                    }
                }
            }
            this.Focus();
        }

        /// <summary>
        /// Manage focus
        /// </summary>
        protected void RestoreFocus()
        {
            if (savedFocus != null)
            {
                savedFocus.Focus();
            }
        }

        /// <summary>
        /// Reset scrollbar
        /// </summary>
        protected void ResetScrollbars()
        {
            SizeModeEnum tempSizeMode = sizeMode;
            double fWidth;
            double fHeight;

            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                fWidth = ImageDefs.imgWidth(hDIB);
                fHeight = ImageDefs.imgHeight(hDIB);
            }
            else // WFA
            {
                fWidth = CaptureImageFullSize.Width;
                fHeight = CaptureImageFullSize.Height;
            }

            if (EnableCapture)
            {
                fWidth *= (double)CaptureImageFullSize.Width/(double)CaptureImagePreviewSize.Width;
                fHeight *= (double)CaptureImageFullSize.Height/(double)CaptureImagePreviewSize.Height;
            }

            // The value-changed handlers force Zoom mode. Setting sizeMode to Zoom here and
            // restoring it afterwards keeps the saved mode from being overwritten by those
            // handlers.
            sizeMode = SizeModeEnum.Zoom;  // temporarily disable programmatic calls to scrollbar_valuechanged
            switch(tempSizeMode)
            {
                case SizeModeEnum.Normal:
                    hScrollbar.Value = hScrollbar.Minimum;
                    vScrollbar.Value = vScrollbar.Minimum;
                    break;
                case SizeModeEnum.CenterImage:
                    // Centre mode puts each scrollbar at the midpoint of the image. For a 640 x
                    // 480 image that is 320 and 240. A value outside the scrollbar range makes the
                    // assignment throw.
                    hScrollbar.Value = (int)Math.Round((fWidth/2.0));
                    vScrollbar.Value = (int)Math.Round((fHeight/2.0));
                    break;
            }
            sizeMode = tempSizeMode;  // re-enable scrollbar_valuechanged
        }
        #endregion

        #region Public Functions

        /// <summary>
        /// This method sets the control as the currently active imaging device
        /// and configures the imaging parameters to use the configured profile
        /// and attempts to enable imaging options set in the configID parameter.
        /// </summary>
        public void Connect()
        {
            trace.WriteLine(">Connect()");
            uint configID = 0;
            // With an empty profile name, the beep-on-unload option is requested in place of the
            // default configID of 0.
            if (String.Compare(profile,"") == 0)
            {
                configID=(uint)ImgProfileControl.imgProfileBeepOnUnload;
            }
            LastErrorCode = ImageDefs.imgInitCamera(configFilePath, profile, ref configID);
            // This line is reached only when imgInitCamera returns imgOk, because any error thrown
            // by LastErrorCode leaves bConnected false.
            bConnected = true;
            trace.WriteLine("<Connect()="+imgResult);
        }

        /// <summary>
        /// This method clears the configuration set by it's connect partner
        /// </summary>
        public void Disconnect()
        {
            trace.WriteLine(">Disconnect()");
            LastErrorCode = ImageDefs.imgUninitCamera();
            bConnected = false;
            trace.WriteLine("<Disconnect()="+imgResult);
        }

        /// <summary>
        /// Changes the brightness according to the percentage passed in
        /// </summary>
        /// <param name="brightness">Integer within range [0,100]</param>
        /// <exception cref="ImageException">
        /// <para>imgErrorAlreadyCapturing - could not set brightness of captured image</para>
        /// <para>imgErrorInvalidParm - value passed in was outside range</para>
        /// </exception>
        public void AdjustBrightness(int brightness)
        {
            int brightnessLevel = 0;
            // Make sure not capturing
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            // Validate brightness is in between 0 and 100
            if ((brightness>100) || (brightness<0))
            {
                throw new ImageException(ImgResult.imgErrorInvalidParm);
            }

            // Maps the percentage in [0,100] onto the signed level range [-255,255]: 0 gives -255,
            // 50 gives 0 and 100 gives 255.
            float range = (Convert.ToSingle(brightness)*510.0f/100.0f)-255.0f;
            brightnessLevel = (int)Math.Round(range,0);
            LastErrorCode = ImageDefs.imgBrightness(hDIB, brightnessLevel);
            Invalidate();
        }

        /// <summary>
        /// Changes the contrast according to the percentage passed in
        /// </summary>
        /// <param name="contrast">Integer within range [0,100]</param>
        /// <exception cref="ImageException">
        /// <para>imgErrorAlreadyCapturing - could not set contrast of captured image</para>
        /// <para>imgErrorInvalidParm - value passed in was outside range</para>
        /// </exception>
        public void AdjustContrast(int contrast)
        {
            int contrastlevel = 0;
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }
            // Validate contrast is in between 0 and 100
            if ((contrast>100) || (contrast<0))
            {
                throw new ImageException(ImgResult.imgErrorInvalidParm);
            }
            // Same mapping as brightness: 0 gives -255, 50 gives 0, 100 gives 255.
            float range = (Convert.ToSingle(contrast)*510.0f/100.0f)-255.0f;
            contrastlevel = (int)Math.Round(range,0);
            LastErrorCode = ImageDefs.imgContrast(hDIB, contrastlevel);
            Invalidate();
        }

        /// <summary>
        /// Sets the threshold level of this instance of the image control
        /// </summary>
        /// <param name="threshold">Value must be within range of [1,255]</param>
        public void AdjustThreshold(int threshold)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            if ((threshold>255) || (threshold<1))
            {
                throw new ImageException(ImgResult.imgErrorInvalidParm);
            }

            LastErrorCode = ImageDefs.imgThreshold(hDIB, threshold);
            Invalidate();
        }

        /// <summary>
        /// Applies the infinity filter to the image
        /// </summary>
        public void ApplyInfinityFilter()
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }
            LastErrorCode = ImageDefs.imgInfinityFilter(hDIB);
            Invalidate();
        }

        /// <summary>
        /// Applies an averaging filter to the image
        /// </summary>
        public void AverageImage()
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }
            LastErrorCode = ImageDefs.imgAverage(hDIB);
            Invalidate();
        }

        /// <summary>
        /// This method clears the currently configured input hDIB and sets it's
        /// background to the color identified by the parameter, bkgColor
        /// </summary>
        /// <param name="bkgColor">A valid system Color object</param>
        public void ClearImage(Color bkgColor)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            LastErrorCode = ImageDefs.imgClear(hDIB, this.SysColorToDolphin(bkgColor));
            Invalidate();
        }

        /// <summary>
        /// This method copies the given handle image to the destination handle,
        /// replacing the currently configured image in this control.  If the destination
        /// handle contains an allocatedHDIB, it will be unloaded prior to copying the 
        /// destination image
        /// </summary>
        /// <param name="hImgSource">must be a valid HDIB</param>
        public void CopyImage(nint hImgSource)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            // The source is validated before the current image is unloaded, so an invalid source
            // leaves the existing hDIB in place. The control's own image is already in place, and
            // unloading it would free the source before it is copied.
            LastErrorCode = ImageDefs.imgHDIBIsValid(hImgSource);
            if (hImgSource == hDIB)
                return;
            if (hDIB != IntPtr.Zero)
            {
                ImageDefs.imgUnloadHDIB(hDIB);
            }
            hDIB = ImageDefs.imgCreateCopyHDIB(hImgSource);
            LastErrorCode = ImageDefs.imgHDIBIsValid(hDIB);

            // OnResize recomputes the layout for the new image size before the scrollbars are
            // reset from that size.
            this.OnResize( new EventArgs() );
            ResetScrollbars();
        }
        
        /// <summary>
        /// This method copies the given handle image to the destination handle.
        /// If the destination handle contains an allocated HDIB, it will be unloaded
        /// prior to copying the source image
        /// </summary>
        /// <param name="hImgDest"></param>
        /// <param name="hImgSource">must be a valid HDIB</param>
        public void CopyImage(ref nint hImgDest, nint hImgSource)
        {
            // When the source and destination are the same handle, the method returns early.
            // Without this, the source would be unloaded before it is copied.
            if (hImgSource == hImgDest)
                return;

            LastErrorCode = ImageDefs.imgHDIBIsValid(hImgSource);
            if (hImgDest != IntPtr.Zero)
            {
                ImageDefs.imgUnloadHDIB(hImgDest);
            }
            hImgDest = ImageDefs.imgCreateCopyHDIB(hImgSource);
            LastErrorCode = ImageDefs.imgHDIBIsValid(hImgDest);
        }


        /// <summary>
        /// This method will crop the currently configured HDIB to the new size defined by the 
        /// rectangle parameters passed in. All rectangle parameters must be greater than zero
        /// unless the parameter is bypassed by setting it equal to ImageDefs.IMG_DEFAULT_HDIB_PARAMETER
        /// and the sum of the rectangle parameters must not exceed the input HDIB.
        /// </summary>
        /// <param name="x">X coordinate of top left corner of new image</param>
        /// <param name="y">Y coordinate of top left corner of new image</param>
        /// <param name="width">Width of the new image</param>
        /// <param name="height">Height of the new image</param>
        public void CropImage(int x, int y, int width, int height)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            // Negative arguments are cast to uint, so they wrap to large values that the library
            // receives as they are.
            LastErrorCode = ImageDefs.imgCrop(hDIB, (uint)x, (uint)y, (uint)width, (uint)height);
            
            this.OnResize( new EventArgs() );
            ResetScrollbars();
        }

        /// <summary>
        /// Removes speckles from the image
        /// </summary>
        /// <param name="threshold">Value must be within range of [0,8]</param>
        /// <param name="bkgColor">Background color of the image</param>
        public void DespeckleImage(int threshold, Color bkgColor)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            if ((threshold > 8) || (threshold < 0))
            {
                throw new ImageException(ImgResult.imgErrorInvalidParm);
            }
            LastErrorCode = ImageDefs.imgDespeckle(hDIB, (uint)threshold, this.SysColorToDolphin(bkgColor));
            Invalidate();
        }

        /// <summary>
        /// Dithers the image to 2 or 16 colors
        /// </summary>
        /// <param name="ditherMode"></param>
        /// <exception cref="ImageException">
        /// <para>imgErrorAlreadyCapturing - this operation is not allowed when the image is in the process of being captured</para>
        /// <para>imgErrorInvalidParm - the parameter passed in is invalid</para>
        /// </exception>
        public void DitherImage(DitherMode ditherMode)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }
            switch (ditherMode)
            {
                case DitherMode.DM_DITHER2:
                    LastErrorCode = ImageDefs.imgDither2Color(hDIB);
                    break;
                case DitherMode.DM_DITHER16:
                    LastErrorCode = ImageDefs.imgDither16Color(hDIB);
                    break;
                default:
                    throw new ImageException(ImgResult.imgErrorInvalidParm);
            }
            Invalidate();
        }

        /// <summary>
        /// This method changes the cHDIB handle to contain the image data from the hDIB
        /// (standard version) flipped along one of the 4 flip modes
        /// </summary>
        /// <param name="mode">imageProc.h::FlipMode enum</param>
        /// <exception cref="ImageException">
        /// <para>imgErrorAlreadyCapturing</para>
        /// <para>imgErrorInvalidParm</para>
        /// <para>imgErrorInvalidHDIB</para>
        /// <para>imgErrorUnknown</para>
        /// </exception>
        public void FlipImage(FlipMode mode)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            switch (mode)
            {
                case FlipMode.HORIZONTAL:
                    LastErrorCode = ImageDefs.imgFlipHorizontal(hDIB);
                    break;
                case FlipMode.VERTICAL:
                    LastErrorCode = ImageDefs.imgFlipVertical(hDIB);
                    break;
                // Lake reflect uses the same call as horizontal flip.
                case FlipMode.LAKE_REFLECT:
                    LastErrorCode = ImageDefs.imgFlipHorizontal(hDIB);
                    break;
                // Mirror reflect uses the same call as vertical flip.
                case FlipMode.MIRROR_REFLECT:
                    LastErrorCode = ImageDefs.imgFlipVertical(hDIB);
                    break;
                default:
                    throw new ImageException(ImgResult.imgErrorInvalidParm);
            }
            Invalidate();
        }

        /// <summary>
        /// This method returns the number of colors set in the attribute of the bitmatp info header.
        /// </summary>
        /// <returns></returns>
        public ColorDepth GetColorDepth()
        {
            // Any color count other than 2, 16 or 256 returns the zero value of ColorDepth.
            ColorDepth result = (ColorDepth)0;
            switch (ImageDefs.imgNumColors(hDIB))
            {
                case 2:
                    result = ColorDepth.COLORS_2;
                    break;
                case 16:
                    result = ColorDepth.COLORS_16;
                    break;
                case 256:
                    result = ColorDepth.COLORS_256;
                    break;
            }
            return result;
        }

        /// <summary>
        /// Indicates the exposure mode to be used for imaging operations
        /// </summary>
        public ImgExposureMode ExposureMode
        {
            get
            {
                int mode = 0;
                LastErrorCode = ImageDefs.imgGetExposureMode(ref mode);
                return (ImgExposureMode)mode;
            }
            set { LastErrorCode = ImageDefs.imgSetExposureMode((int)value); }
        }

        /// <summary>
        /// Returns field corresponding to enumerated value
        /// </summary>
        /// <param name="field"></param>
        /// <param name="val"></param>
        public void GetExposureField(ImgExposureField field, ref int val)
        {
            // The buffer holds the field id in the first int and receives its value in the second.
            // The size is passed in bytes, 2 ints x 4 = 8.
            int[] input = new int[2];
            input[0] = (int)field;
            LastErrorCode = ImageDefs.imgGetExposureSettings(input, input.Length*4);
            val = input[1];
        }

        /// <summary>
        /// Determines the type of imager being used in the hand-held device.
        /// The imager may not be attached/detected properly, in which case
        /// the Nonexistent type will be returned
        /// </summary>
        public ImagerTypes GetImagerType()
        {
            return ImageDefs.imgGetImagerType();
        }

        /// <summary>
        /// Returns the BitCounte attribute of this instance
        /// </summary>
        /// <returns></returns>
        public int GetImageBitCount()
        {
            return ImageDefs.imgBitCount(hDIB);
        }

        /// <summary>
        /// Inverts this image in it's entirety
        /// </summary>
        /// <exception cref="ImageException">
        /// <para>imgErrorAlreadyCapturing</para>
        /// <para>imgErrorInvalidParm</para>
        /// <para>imgErrorInvalitHDIB</para>
        /// <para>imgErrorUnknown</para>
        /// </exception>
        public void InvertImage()
        {
            if (this.EnableCapture)
            {
                throw new ImageException( ImgResult.imgErrorAlreadyCapturing);
            }

            LastErrorCode = ImageDefs.imgInvert(hDIB);
            Invalidate();
        }

        /// <summary>
        /// This method loads a file into this control in one of the supported file formats.
        /// This method cannot be called while image capture is floating or parameters will conflict
        /// as a result of two diff parements using the same variables.  So throw an exception
        /// if image capture is taking place.
        /// </summary>
        /// <param name="sFilename"></param>
        /// <param name="fileFormat"></param>
        /// <exception cref="ImageException">
        /// <para>imgErrorAlreadyCapturing</para>
        /// <para>imgErrorInvalidParm</para>
        /// <para>imgErrorInvalidHDIB</para>
        /// <para>imgErrorUnknown</para>
        /// <para>imgErrorFileIO</para>
        /// <para>imgErrorUnsupported</para>
        /// </exception>
        public void LoadFile(string sFilename, SaveFormat fileFormat)
        {
            nint hdib = IntPtr.Zero;

            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            switch (fileFormat)
            {
                case SaveFormat.SF_BMP:
                    hdib = ImageDefs.imgLoadBMP(sFilename);
                    break;
                case SaveFormat.SF_JPG:
                    hdib = ImageDefs.imgLoadJPG(sFilename);
                    break;
                case SaveFormat.SF_PNG:
                    hdib = ImageDefs.imgLoadPNG(sFilename);
                    break;
            }
            // The new image is validated before the old one is unloaded. If no case matched, hdib
            // stays zero and validation fails before hDIB is touched.
            LastErrorCode = ImageDefs.imgHDIBIsValid(hdib);
            // If unloading the old image fails, the exception leaves the new hdib unassigned and
            // hDIB still pointing at the old image.
            LastErrorCode = ImageDefs.imgUnloadHDIB(hDIB);
            hDIB = hdib;
            
            this.OnResize( new EventArgs() );
            ResetScrollbars();
        }

        /// <summary>
        /// This method overlays the current hDIB with the text in buffer at the location and color specified. 
        /// </summary>
        /// <param name="buffer">text to be displayed</param>
        /// <param name="alignment">alignment of text in image</param>
        /// <param name="fontHeight">font height</param>
        /// <param name="rasterOp">operation used to overlay HDIB</param>
        /// <exception cref="ImageException">
        /// <para>imgErrorUnknown - hDIB is not correct or pointer not send</para>
        /// <para>imgErrorMemoryAllocation</para>
        /// <para>imgErrorAllocatingResource</para>
        /// <para>imgErrorAlreadyCapturing</para>
        /// </exception>
        public void OverlayWithBuffer(string buffer, ImgAlignment alignment, int fontHeight, RasterOp rasterOp)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            LastErrorCode = ImageDefs.imgOverlayBuffer(hDIB, buffer, alignment, fontHeight, rasterOp);
            Invalidate();
        }

        /// <summary>
        /// This method overlays the current hDIB with the time/date at the location specified.
        /// </summary>
        /// <param name="alignment">Horizontal alignment of text (overlayTop, overlayBottom)</param>
        /// <param name="fontHeight">Height of font</param>
        /// <param name="rasterOp">operation used to overlay HDIB</param>
        public void OverlayWithTimeDate(ImgAlignment alignment, int fontHeight, RasterOp rasterOp)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            LastErrorCode = ImageDefs.imgOverlayTimeDate(hDIB, alignment, fontHeight, rasterOp);
            Invalidate();
        }

        /// <summary>
        /// This method calls a rank filter routine for the value of the parameter passed in.
        /// </summary>
        /// <param name="rank">One of FilterRank enums</param>
        public void RankFilter(FilterRank rank)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            LastErrorCode = ImageDefs.imgRankFilter(hDIB, (int)rank);
            Invalidate();
        }
        
        /// <summary>
        /// This method resizes the image by the value supplied.
        /// </summary>
        /// <param name="scale">an integer between [5,100]</param>
        /// <exception cref="ImageException">
        /// <para>imgErrorAlreadyCapturing</para>
        /// <para>imgErrorinvalidParm</para>
        /// <para>imgErrorInvalidHDIB</para>
        /// <para>imgErrorMemoryAllocation</para>
        /// </exception>
        public void ResizeImage(int scale)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            if ((scale > 100) || (scale < 5))
            {
                throw new ImageException(ImgResult.imgErrorInvalidParm);
            }
            LastErrorCode = ImageDefs.imgScale(hDIB, scale);

            this.OnResize( new EventArgs() );
            ResetScrollbars();
        }

        /// <summary>
        /// This method can save a copy of the current DIB in any of the supported formats.
        /// </summary>
        /// <param name="sFilename"></param>
        /// <param name="fileFormat"></param>
        /// <param name="qualFactor">Value must be within range of [0,100]</param>
        public void SaveFile(string sFilename, SaveFormat fileFormat, int qualFactor)
        {
            // The quality is clamped to [0,100] instead of throwing. Only the JPG save uses it.
            if(qualFactor > 100)
            {
                qualFactor = 100;
            }

            if (qualFactor < 0)
            {
                qualFactor = 0;
            }

            switch (fileFormat)
            {
                case SaveFormat.SF_BMP:
                    LastErrorCode = ImageDefs.imgSaveBMP(hDIB, sFilename);
                    break;
                case SaveFormat.SF_JPG:
                    LastErrorCode = ImageDefs.imgSaveJPG(hDIB, sFilename, qualFactor);
                    break;
                case SaveFormat.SF_PNG:
                    LastErrorCode = ImageDefs.imgSavePNG(hDIB, sFilename);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Sets the number of colors to use in the image.
        /// </summary>
        /// <param name="colorDepth"></param>
        public void SetColorDepth(ColorDepth colorDepth)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }
            LastErrorCode = ImageDefs.imgConvert(hDIB, (int)colorDepth);
            Invalidate();
        }

        /// <summary>
        /// This method sets the exposure field to the value given.
        /// <see cref="SetConstraints"/>
        /// </summary>
        /// <param name="field"></param>
        /// <param name="val"></param>
        public void SetExposureField(ImgExposureField field, int val)
        {
            int[] input = new int[2];
            input[0] = (int)field;
            // The value is passed through SetConstraints before it is sent in the second slot of
            // the 8-byte buffer.
            input[1] = ImageDefs.SetConstraints(field, val);
            LastErrorCode = ImageDefs.imgSetExposureSettings(input, input.Length*4);
        }

        /// <summary>
        /// This method performs the gamma correction based on the gamma value
        /// </summary>
        /// <param name="gamma">Typical range for gamma is between 0 and 3</param>
        /// <exception cref="ImageException">
        /// <para>imgErrorAlreadyCapturing</para>
        /// <para>imgErrorInvalidParm</para>
        /// <para>imgErrorInvalidHDIB</para>
        /// </exception>
        public void SetImageGammaCorrection(double gamma)
        {
            // The conversion runs before the capture check, so it uses workArea even when an
            // exception is about to be thrown.
            int[] data = ConvertToCDouble(gamma);

            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            LastErrorCode = ImageDefs.imgGammaCorrection(hDIB, data[0], data[1]);
            Invalidate();
        }

        /// <summary>
        /// This method does a sharpen filter from a list
        /// </summary>
        /// <param name="sharpen">between 9 and 32</param>
        public void SharpenImage(int sharpen)
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            if ((sharpen > 32) || (sharpen < 9))
            {
                throw new ImageException(ImgResult.imgErrorInvalidParm);
            }

            // Calculate the new sharpen divider value
            float range = (Convert.ToSingle(sharpen)* -23.0f / 100.0f) + 32.0f;
            int erodeDivide = (int)Math.Round(range, 0);

            LastErrorCode = ImageDefs.imgSharpen(hDIB, erodeDivide);
            Invalidate();
        }

        /// <summary>
        /// Stretches the histogram of the image
        /// </summary>
        public void StretchHistogram()
        {
            if (this.EnableCapture)
            {
                throw new ImageException(ImgResult.imgErrorAlreadyCapturing);
            }

            LastErrorCode = ImageDefs.imgHistogramStretch(hDIB);
            Invalidate();
        }
        #endregion

        #region Protected Methods

        /// <summary>
        /// The last ImgResult returned by the imaging library.
        /// </summary>
        protected ImgResult LastErrorCode
        {
            get { return imgResult; }
            set
            {
                imgResult = value;
                // Profile and config-file errors are rethrown with a message naming the profile
                // and file path. Every other non-ok code is thrown below without a message.
                switch (imgResult)
                {
                    // Generate exception and leave
                    case ImgResult.imgErrorProfileNotFound:
                        throw new ImageException(imgResult, "Profile '" + Profile + "' not found in " + ConfigFilePath);
                    case ImgResult.imgErrorConfigFileRead:
                        throw new ImageException(imgResult, "Error reading " + ConfigFilePath);
                    default:
                        // valid result passed
                        break;
                }

                // Throw exception any time there's an error
                if (imgResult != ImgResult.imgOk)
                {
                    throw new ImageException(imgResult);	
                }
            }
        }
        #endregion

        #region Properties
        /// <summary>
        /// Indicates whether image capture is currently running
        /// </summary>
        public abstract bool EnableCapture
        {
            get;
            set;
        }

        /// <summary>
        /// Turn on/off the aiming dot used for image capture
        /// </summary>
        /// <value></value>
        public bool Aimer
        {
            get
            {
                bool state = false;
                LastErrorCode = ImageDefs.imgGetAimer(ref state);
                return state;
            }
            set { LastErrorCode = ImageDefs.imgSetAimer(value);}
        }

        /// <summary>
        /// Indicates the border width for this control
        /// </summary>
        /// <value></value>
        public uint BorderWidth
        {
            get { return nBorderWidth; }
            set
            {
                // borderwidth can't be larger than 1/3 the minimum dimension
                int nMaxBorder = Math.Min(Width, Height) / 3;
                if(value>nMaxBorder) 
                    value = (uint)nMaxBorder;

                nBorderWidth = value; 
                this.OnResize( new EventArgs() );
            }
        }

        /// <summary>
        /// Displays whether this control has been connected or not
        /// </summary>
        public bool Connected
        {
            get
            {   
                return bConnected;
            }
        }

        /// <summary>
        /// The path and file name to be used for configuration information
        /// </summary>
        /// <value></value>
        public string ConfigFilePath
        {
            get { return configFilePath; }
            set { configFilePath = value; }
        }

        /// <summary>
        /// Determines whether to turn on/off the illumination LED
        /// </summary>
        /// <value></value>
        public bool Illumination
        {
            get
            {
                bool state = false;
                LastErrorCode = ImageDefs.imgGetIllumination(ref state);
                return state;
            }
            set { LastErrorCode = ImageDefs.imgSetIllumination(value);}
        }

        /// <summary>
        /// This method exposes the handle of the bitmap image as a number.
        /// </summary>
        public nint ImageHandle
        {
            get  {return hDIB;}
        }

        /// <summary>
        /// Get Image Height
        /// </summary>
        public int ImageHeight
        {
            get
            {
                if (Environment.OSVersion.Platform == PlatformID.WinCE)
                {
                    return ImageDefs.imgHeight(hDIB);
                }
                else
                    return 0;
            }
        }

        /// <summary>
        /// Get Image Width
        /// </summary>
        public int ImageWidth
        {
            get
            {
                if (Environment.OSVersion.Platform == PlatformID.WinCE)
                {
                    return ImageDefs.imgWidth(hDIB);
                }
                else
                    return 0;
            }
        }

        /// <summary>
        /// Value in the horizontal scrollbar in ImageBox
        /// </summary>
        public int ScrollBarHorz
        {
            get { return hScrollbar.Value; }
            set { hScrollbar.Value = value; }
        }

        /// <summary>
        /// Change of the Horizontal Small Value in the scrollbar of ImageBox
        /// </summary>
        public int ScrollBarHorzSmallChange
        {
            get { return hScrollbar.SmallChange; }
        }

        /// <summary>
        /// Change of the Horizontal Large Value in the scrollbar of ImageBox
        /// </summary>
        public int ScrollBarHorzLargeChange
        {
            get { return hScrollbar.LargeChange; }
        }

        /// <summary>
        /// Value in the vertical scrollbar in ImageBox
        /// </summary>
        public int ScrollBarVert
        {
            get { return vScrollbar.Value; }
            set { vScrollbar.Value = value; }
        }

        /// <summary>
        /// Change of the Vertical Small Value in the scrollbar of ImageBox
        /// </summary>
        public int ScrollBarVertSmallChange
        {
            get { return vScrollbar.SmallChange; }
        }

        /// <summary>
        /// Change of the Vertical Large Value in the scrollbar of ImageBox
        /// </summary>
        public int ScrollBarVertLargeChange
        {
            get { return vScrollbar.LargeChange; }
        }

        /// <summary>
        /// Display image Size mode
        /// </summary>
        public SizeModeEnum SizeMode
        {
            get { return sizeMode; }
            set
            {
                sizeMode = value; 
                // Changing the size mode always resets the zoom to 100%.
                fZoomValue = 100;
                this.OnResize( new EventArgs() ); 
                ResetScrollbars();
            }
        }

        /// <summary>
        /// Indicates whether or not to ref scrollbars
        /// </summary>
        /// <value></value>
        public ScrollBarsEnum ScrollBars
        {
            get {return scrollBars;}
            set {scrollBars = value; OnResize(new EventArgs()); }
        }

        /// <summary>
        /// The name of the profile to use in capturing images
        /// </summary>
        public string Profile
        {
            get { return profile; }
            set 
            {
                profile = value;
                // The profile is applied only by reconnecting. While capturing, capture is stopped
                // around the reconnect and started again afterwards.
                if (this.EnableCapture)
                {
                    // You cannot set the profile while capturing, so stop current capturing.
                    ImageDefs.imgStopCapture();
                    Disconnect();
                    Connect();
                    ImageDefs.imgStartCapture();
                }
                else if (this.Connected)
                {
                    // We are in connected (not capturing), so disconnect and reconnect
                    Disconnect();
                    Connect();
                }
            }
        }

        /// <summary>
        /// Indicates whether trace mode is turned on
        /// </summary>
        /// <value></value>
        public bool TraceMode
        {
            get {return bTraceMode;}
            set 
            {  
                if (Environment.OSVersion.Platform == PlatformID.WinCE)
                {
                    bTraceMode = value;
                    if (bTraceMode)
                    {
                        if (trace != null) trace.Open(@"\Image.NET.log");
                        ImageDefs.imgConfigDebug(1, 8, ImgDebugOut.imgDbgOutLogfile);
                    }
                    else
                    {
                        // trace is static and shared by all instances, so closing it here also
                        // stops tracing for other controls.
                        trace.Close();
                        ImageDefs.imgConfigDebug(0, 8, ImgDebugOut.imgDbgOutLogfile);
                    }
                }
            }
        }

        /// <summary>
        /// Zoom percentage (values from 1 to 500) 
        /// </summary>
        public double ZoomValue
        {
            get { return fZoomValue; }
            set
            {
                double tempZoomValue = fZoomValue;
                switch(sizeMode)
                {
                    case SizeModeEnum.StretchImage:
                        // do nothing - cannot be zoomed.
                        break;
	                default:
                        // Zoom is clamped to [1,500]. A change of more than 0.05 switches the
                        // control to Zoom mode. StretchImage ignores the value, but the control
                        // still resizes.
                        if (value < 1)
                            fZoomValue = 1;
                        else if (value > 500)
                            fZoomValue = 500;
                        else
                            fZoomValue = value;
                        if ((Math.Abs(fZoomValue - tempZoomValue)  > 0.05) && (this.sizeMode != SizeModeEnum.Zoom))
                            this.sizeMode = SizeModeEnum.Zoom;
                        break;
                }
                OnResize( new EventArgs() );
            }
        }

        /// <summary>
        /// Normal mode Image Size 
        /// </summary>
        protected Size CaptureImageFullSize
        {
            // The full and preview sizes are fixed. Their ratios, 640/212 and 480/160 = 3, drive
            // every capture-time scaling in this class.
            get	{ return new Size(640, 480);}
        }

        /// <summary>
        /// Preview mode Image Size 
        /// </summary>
        protected Size CaptureImagePreviewSize
        {
            get	{ return new Size(212, 160);}
        }

        #endregion

        #region HelperFunctions
        /// <summary>
        /// Recreates the given HDIB with the given size and copies the pixel data into it
        /// </summary>
        /// <param name="hdib">HDIB to fill</param>
        /// <param name="width">Width of the image</param>
        /// <param name="height">Height of the image</param>
        /// <param name="sFilename">Not used</param>
        /// <param name="pData">Pixel data</param>
        protected void SetHDIBData(nint hdib, int width, int height, string sFilename, byte[] pData)
        {
            // The HDIB is rebuilt as 8 bits per pixel, so the copy below assumes one byte per
            // pixel and a row size exactly equal to the width.
            LastErrorCode = ImageDefs.imgRecreateHDIBExt(hdib, width, height, 255, 8);
            try
            {
                // dataSize is width times height, for example 640 x 480 = 307200 bytes. pData must
                // hold at least this many bytes, or Marshal.Copy throws and the catch reports
                // imgErrorMemoryAllocation.
                int dataSize = ImageDefs.imgHeight(hdib) * ImageDefs.imgWidth(hdib);
                System.Runtime.InteropServices.Marshal.Copy(pData, 0, ImageDefs.imgBitsPtr(hdib), dataSize);
            }
            catch
            {
                // Assigning a non-ok result through LastErrorCode always throws an ImageException,
                // so the validity check and flip below are skipped when the copy fails.
                LastErrorCode = ImgResult.imgErrorMemoryAllocation;
            }

            LastErrorCode = ImageDefs.imgHDIBIsValid(hdib);
            // The pixel data is flipped after it is copied in. Any caller that supplies pData
            // depends on this flip being applied.
            LastErrorCode = ImageDefs.imgFlipHorizontal(hdib);
        }
        #endregion

        #region Fields
        // Trace object
        protected static PDTTrace trace = new PDTTrace();
        #endregion
    }
    #endregion
}
