/*
 * A control that shows images from a 2D imaging engine, held in a device-independent bitmap handle
 * (hDIB), and lets the user pan across them. On Windows CE it creates that bitmap and a hidden
 * hotkey window; on other platforms it paints an embedded designer bitmap instead. Setting
 * EnableCapture to true starts the engine and a 10 ms timer that captures and draws preview
 * frames. Setting it to false stops the timer, takes one full capture, draws it and raises
 * ImageEvent. OnResize recomputes the image rectangle, zoom, frame buffer and scroll ranges, which
 * painting and mouse panning then rely on. The trigger hotkey drives EnableCapture through
 * OnMsgReceived.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using LANLETIX.DataCollection.Imaging;
using LANLETIX.DataCollection.WinCE.Common;
using Microsoft.WindowsCE.Forms;
using Message = Microsoft.WindowsCE.Forms.Message;


namespace LANLETIX.DataCollection.WinCE.Imaging
{
	using Imaging = LANLETIX.DataCollection.Imaging;

	// ImageControl
	//
	//		Control that can load, display and capture images from a 2D imaging device.

	public class ImageControl: Imaging.ImageBase, IPdtMsgHandler
	{
		/// <summary>
		/// Pixel thickness given to each visible scroll bar; it is also part of the control's
		/// minimum size.
		/// </summary>
		private const Int32 defaultScrollSize = 13;
		private const Int32 MAX_PATH = 260;
		/// <summary>
		/// ProfileList reads into fixed slots of MAX_PATH two-byte characters each, so its buffer
		/// is 100 * 520 = 52000 bytes.
		/// </summary>
		private const Int32 MAX_PROFILES = 100;

		private System.Windows.Forms.Timer dispTimer = new System.Windows.Forms.Timer();

		private Imaging.TriggerKeyEnum nTriggerKey;
		private LocalMsgWindow hotkeyWin;
		/// <summary>
		/// A trigger release stops capture only when more than this many milliseconds have passed
		/// since the press that started it.
		/// </summary>
		public UInt32 keyLatchInv = 750; // in msec
		/// <summary>
		/// Environment.TickCount taken at the press that started capture; OnMsgReceived resets it
		/// to zero after a short tap.
		/// </summary>
		int keyDownTickCount;

		/// <summary>
		/// Pointer position and scroll values saved on MouseDown; OnMouseMove pans relative to
		/// these values, not relative to the previous move.
		/// </summary>
		private int lastMouseX;
		private int lastMouseY;
		private int lastScrollX;
		private int lastScrollY;

		/// <summary>
		/// Identifier under which the trigger key is registered; OnMsgReceived compares it against
		/// the message WParam.
		/// </summary>
		private const Int32 HOTKEY_ID_IMG = 50432;

		public delegate void ImageEventHandler(object sender, EventArgs e);
		public event ImageEventHandler ImageEvent;

		public ImageControl()
		{
			if (Environment.OSVersion.Platform == PlatformID.WinCE)
			{
				// Creates an 8-bit bitmap at the full capture size before any capture, so OnResize
				// and painting have a handle to query.
				hDIB = Imaging.ImageDefs.imgCreateHDIBExt(CaptureImageFullSize.Width,
					CaptureImageFullSize.Height, 255, 8);

				hotkeyWin = new LocalMsgWindow(this);
			}

			MouseDown += new MouseEventHandler(OnMouseDown);
			MouseMove += new MouseEventHandler(OnMouseMove);
			dispTimer.Tick +=new EventHandler(OnTimer);
			// The timer's Enabled flag also serves as the capture state that EnableCapture
			// returns.
			dispTimer.Interval = 10;
		}

		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			base.OnPaint(e);

			System.Drawing.Rectangle rect;
			Pen pen = new Pen(Color.Black, BorderWidth *2);
			IntPtr windowHdc;

			rect = new Rectangle(0, 0, Width-1, Height-1);
			e.Graphics.DrawRectangle(pen, rect);
			pen.Dispose();

			if (Environment.OSVersion.Platform == PlatformID.WinCE)
			{
				// The device context taken from Graphics is released after drawing, because the
				// Graphics object cannot be used while its HDC is held.
				windowHdc = e.Graphics.GetHdc();
				DisplayImage(e.Graphics, windowHdc);
				e.Graphics.ReleaseHdc(windowHdc);
			}
			else
			{
				// The resource name is the assembly's simple name (FullName up to its first comma)
				// followed by ".Designer640x480.bmp".
				System.IO.Stream s = Assembly.GetExecutingAssembly().GetManifestResourceStream(Assembly.GetExecutingAssembly().FullName.Substring(0, Assembly.GetExecutingAssembly().FullName.IndexOf(','))+".Designer640x480.bmp");
				System.Drawing.Bitmap designerBitmap = new System.Drawing.Bitmap(s);

                if (sizeMode == SizeModeEnum.StretchImage)
                {
                    e.Graphics.DrawImage(designerBitmap, imageRect, new Rectangle(0, 0, designerBitmap.Width, designerBitmap.Height), GraphicsUnit.Pixel);
				}
				else
				{
					// Size of the source rectangle in designer-bitmap pixels: a quarter of the
					// view, scaled inversely by zoom; for example, a 200-pixel-wide view at zoom
					// 50 takes 100 pixels.
					double Width = (double)imageRect.Width / 4.0;
					double Height = (double)imageRect.Height / 4.0;
					Width = Width * 100 / fZoomValue;
					Height = Height * 100 / fZoomValue;

					if (sizeMode == SizeModeEnum.Normal)
						e.Graphics.DrawImage(designerBitmap, imageRect, new Rectangle(0, 0, (int)Math.Round(Width), (int)Math.Round(Height)), GraphicsUnit.Pixel);
					else
					{
						// Scroll values mark the centre of the view, so the source rectangle is
						// offset by half its size around the quarter-scaled scroll position.
						double ScrollX = (double)hScrollbar.Value / 4.0;
						double ScrollY = (double)vScrollbar.Value / 4.0;
						e.Graphics.DrawImage(designerBitmap, imageRect,	new Rectangle((int)Math.Round(ScrollX - Width / 2.0), (int)Math.Round(ScrollY - Height / 2.0), (int)Math.Round(Width), (int)Math.Round(Height)), GraphicsUnit.Pixel);
					}
				}
				designerBitmap.Dispose();
				s.Close();
			}
		}

		protected override void OnPaintBackground(System.Windows.Forms.PaintEventArgs e)
		{
			SolidBrush myBrush = new SolidBrush(this.BackColor);

			// base background painting causes problems on the device, so it is skipped there
			if (Environment.OSVersion.Platform != PlatformID.WinCE)
				base.OnPaintBackground(e);

			// draw the filler in between the scroll bars
			e.Graphics.FillRectangle(myBrush, vScrollbar.Left, hScrollbar.Top,
				vScrollbar.Width, hScrollbar.Height);
			myBrush.Dispose();
		}			


		/// <summary>
		/// Saves the starting point of a drag.
		/// </summary>
		protected void OnMouseDown(object sender, MouseEventArgs e)
		{
			lastMouseX = e.X;
			lastMouseY = e.Y;
			lastScrollX = hScrollbar.Value;
			lastScrollY = vScrollbar.Value;
		}

		protected void OnMouseMove(object sender, MouseEventArgs e)
		{
			// Panning applies only in modes where the image may be larger than the view.
			if ((sizeMode != SizeModeEnum.StretchImage) && (sizeMode != SizeModeEnum.Zoom))
			{
				// The scroll value falls as the pointer moves right, scaled by 100/zoom and
				// clamped to the bar's range; for example, a 20-pixel drag to the right at zoom
				// 200 subtracts 10.
				hScrollbar.Value = Math.Min(Math.Max(lastScrollX - (Int32)((e.X - lastMouseX) * ((100.0 / ZoomValue))), hScrollbar.Minimum), hScrollbar.Maximum);
				vScrollbar.Value = Math.Min(Math.Max(lastScrollY - (Int32)((e.Y - lastMouseY) * ((100.0 / ZoomValue))), vScrollbar.Minimum), vScrollbar.Maximum);
			}
		}

		//----------------------------------------------------------------------
		// Display a bitmap that's in memory rather than a HDIB.
		//
		//		width		 int    [in]	Bitmap width
		//		height		 int	[in]	Bitmap height
		//		resolution	 int	[in]	Bitmap pixel resolution
		//		imgData		 byte[]	[in]	Bitmap data

		public void DisplayImage(byte[] imgData, int width, int height, int resolution)
		{
			// Loading a bitmap is refused while capturing, because each timer tick captures into
			// the same hDIB.
			if (EnableCapture)
				throw new Imaging.ImageException(Imaging.ImgResult.imgErrorAlreadyCapturing);

			// The bitmap is stored with both dimensions multiplied by resolution; for example, 320
			// x 240 at resolution 2 becomes 640 x 480.
			SetHDIBData(hDIB, width * resolution, height * resolution, "", imgData);

			// Resizing recomputes the zoom and frame buffer for the new image size before the
			// scroll bars are reset.
			OnResize(new EventArgs());
			ResetScrollbars();
		}

		
		public override bool EnableCapture
		{
			set 
			{
				// Comparing against the timer state means a repeated true or repeated false does
				// nothing.
				if (value == true && dispTimer.Enabled == false)
				{
					LastErrorCode = ImageDefs.imgStartCapture();
					// The size is read before the first preview capture so that a change in
					// capture size can be detected.
					int oldWidth = ImageDefs.imgWidth(hDIB), oldHeight = ImageDefs.imgHeight(hDIB);
					
					imgResult = ImageDefs.imgCaptureImage(hDIB, Imaging.ImgCaptureType.imgPreview);
					dispTimer.Enabled = true;
					
					// reset the scrollbars if the capture image changes size when we capture
					if (!CaptureImageFullSize.Equals(new Size(oldWidth, oldHeight)))
					{
						OnResize(new EventArgs());
						ResetScrollbars();
					}
				} 
				else if (value == false && dispTimer.Enabled)
				{
					dispTimer.Enabled = false;
					
					LastErrorCode = ImageDefs.imgStopCapture();
					// After the preview stream stops, one full capture goes into hDIB, is drawn,
					// and ImageEvent then announces it.
					LastErrorCode = ImageDefs.imgCaptureImage(hDIB, Imaging.ImgCaptureType.imgFull);
				                 
					DisplayImage(mainGds, mainHdc);
					
					if (ImageEvent != null)
						ImageEvent(this, new EventArgs());
				}
			}
			get { return dispTimer.Enabled; }
		}


		public string[] ProfileList
		{
			get 
			{
				byte[] buffer = new byte[MAX_PROFILES*(MAX_PATH*2)];
				// The native call returns how many names it wrote, and the array is sized to that
				// count.
				string[] retVal = new string[ImageDefs.imgGetProfileList(ConfigFilePath, buffer, buffer.Length)];
				System.Text.StringBuilder builder;

				// Name i begins at byte offset i*520 and is read two bytes at a time with
				// BitConverter.ToChar.
				for (int i=0; i<= retVal.GetUpperBound(0); i++)
				{
					builder = new System.Text.StringBuilder();

					// The whole 260-character slot is copied, and the name ends at its first null
					// character.
					for (int j=0; j<MAX_PATH*2; j+=2)
						builder.Append(BitConverter.ToChar(buffer, i*(MAX_PATH*2) + j));

					retVal[i] = builder.ToString().Split('\0')[0];
				}

				return retVal; 
			}
		}


		// TriggerKey
		//
		//		Hardware trigger that should cause the image bitmap to be
		//		captured from the image source.
		public Imaging.TriggerKeyEnum TriggerKey
		{
			set 
			{ 
				nTriggerKey = value;

				if (Environment.OSVersion.Platform == PlatformID.WinCE)
				{
					// A zero key unregisters the hotkey; any other value is cast to Keys and
					// registered. This runs only on Windows CE, the only platform where hotkeyWin
					// is created.
					if (nTriggerKey != 0)
						hotkeyWin.Register((WinAPI.HotkeyID)HOTKEY_ID_IMG, (Keys)nTriggerKey);
					else
						hotkeyWin.Unregister();
				}
			}
			get { return nTriggerKey; }
		}
	
		private void OnTimer(object source, EventArgs e)
		{
		 	// Each tick captures a preview frame into hDIB and draws it at once through the
		 	// control's main device context.
		 	imgResult = ImageDefs.imgCaptureImage(hDIB, Imaging.ImgCaptureType.imgPreview);
			DisplayImage(mainGds, mainHdc);
		}

		protected override void OnResize(EventArgs e)
		{
			Boolean resizeFrameBuffer = false;
			Int32 ScrollWidth = 0, ScrollHeight = 0;
			Double Width = 0.0, Height = 0.0, Value;
			SizeModeEnum oldSizeModeValue = this.sizeMode;
			// The minimum size is two borders plus one scroll bar thickness in each direction.
			Size minControlSize = new System.Drawing.Size((Int32)BorderWidth * 2 + defaultScrollSize,
				(Int32)BorderWidth * 2 + defaultScrollSize);
			base.OnResize(e);

			// make sure we've got a big-enough control size
			Size = new Size(Math.Max(minControlSize.Width, Size.Width),
				Math.Max(minControlSize.Height, Size.Height));

			// sizeMode is forced to Zoom during layout and restored from oldSizeModeValue at the
			// end; every decision below tests the saved value.
			sizeMode = SizeModeEnum.Zoom;

			Double ImgWidth;
			Double ImgHeight;

			if (Environment.OSVersion.Platform == PlatformID.WinCE)
			{
				// While capturing, the full capture size is used; otherwise the dimensions of the
				// currently loaded bitmap.
				if (this.EnableCapture)
				{
					ImgWidth = this.CaptureImageFullSize.Width;
					ImgHeight = this.CaptureImageFullSize.Height;
				}
				else
				{
					ImgWidth = Imaging.ImageDefs.imgWidth(hDIB);
					ImgHeight = Imaging.ImageDefs.imgHeight(hDIB);
				}
			}
			else
			{
				ImgWidth = this.CaptureImageFullSize.Width;
				ImgHeight = this.CaptureImageFullSize.Height;
			}
			
			switch (scrollBars)
			{
				case ScrollBarsEnum.Both :
					ScrollHeight = defaultScrollSize;
					ScrollWidth = defaultScrollSize;
					break;
				case ScrollBarsEnum.Horizontal :	
					ScrollHeight = defaultScrollSize;
					break;
				case ScrollBarsEnum.Vertical :
					ScrollWidth = defaultScrollSize;
					break;
			}

			// Up to three passes: in Auto mode, a pass that finds the image larger than the view
			// adds the matching scroll bar, which shrinks imageRect, so the next pass recomputes.
			for (uint Tries = 0; Tries < 3; Tries++)
			{
				imageRect.X = (Int32)nBorderWidth;
				imageRect.Y = (Int32)nBorderWidth;
				imageRect.Width = this.Width - ScrollWidth - (Int32)nBorderWidth * 2;
				imageRect.Height = this.Height - ScrollHeight - (Int32)nBorderWidth * 2;

				if (oldSizeModeValue == SizeModeEnum.StretchImage)
				{
					Height = ImgHeight;
					Width = ImgWidth;
					break;
				}

				if (oldSizeModeValue == SizeModeEnum.Zoom)
				{
					double ZoomHeight = (double)imageRect.Height / ImgHeight;
					double ZoomWidth = (double)imageRect.Width / ImgWidth;

					// Zoom fits the whole image by taking the smaller ratio; for example, a 300 x
					// 200 view of a 640 x 480 image gives min(0.469, 0.417) * 100 = 41.7.
					fZoomValue = (ZoomWidth < ZoomHeight ? ZoomWidth : ZoomHeight) * 100.0;
				}

				// The visible part in image pixels, capped at the image size; for example, a view
				// 200 pixels high at zoom 50 shows 400 rows.
				Height = (double)imageRect.Height / (fZoomValue / 100.0);
				if (Height > ImgHeight) Height = ImgHeight;

				Width = (double)imageRect.Width / (fZoomValue / 100.0);
				if (Width > ImgWidth) Width = ImgWidth;

				if (scrollBars != ScrollBarsEnum.Auto || oldSizeModeValue == SizeModeEnum.Zoom) break;

				if (Height < ImgHeight)
					ScrollWidth = defaultScrollSize;

				if (Width < ImgWidth)
					ScrollHeight = defaultScrollSize;
			}
			
			if (Environment.OSVersion.Platform == PlatformID.WinCE)
			{
				// release the old frame buffer, if there is one
				if (framebufImage != IntPtr.Zero)
				{
					Imaging.ImageDefs.SelectObject(framebufGdsHdc, framebufOldImage);
					Imaging.ImageDefs.DeleteObject(framebufImage);
					framebufImage = IntPtr.Zero;
				} 
				else resizeFrameBuffer = true;

				// make a new bitmap of the correct dimensions for the frame buffer
				framebufImage = LANLETIX.DataCollection.Imaging.ImageDefs.CreateCompatibleBitmap(
					mainHdc, imageRect.Width, imageRect.Height);
				framebufOldImage = Imaging.ImageDefs.SelectObject(framebufGdsHdc, framebufImage);
			}
			else resizeFrameBuffer = true;

			// we need to layout the scrollbars...
			vScrollbar.Location = new Point(this.Width - ScrollWidth - (Int32)nBorderWidth,
				(Int32)nBorderWidth);
			vScrollbar.Size= new Size(ScrollWidth, this.Height - ScrollHeight - (Int32)nBorderWidth * 2);

			hScrollbar.Location = new Point((Int32)nBorderWidth,
				this.Height - ScrollHeight - (Int32)nBorderWidth);
			hScrollbar.Size= new Size(this.Width - ScrollWidth - (Int32)nBorderWidth * 2, ScrollHeight);

			// ...and set their scroll ranges
			try
			{
				// Scroll values are view centres. A scroll bar can reach only Maximum -
				// LargeChange + 1, so adding Value lets the centre reach about ImgHeight -
				// Height/2. For example, ImgHeight 480 and Height 240 give Value 120, Minimum 120,
				// Maximum 480, SmallChange 24.
				Value = (Height / ImgHeight) * (ImgHeight - Height);
				vScrollbar.Minimum = (Int32)Math.Round(Height / 2.0);
				// In Zoom mode the whole image is visible, so the range collapses to a single
				// value.
				if (oldSizeModeValue == SizeModeEnum.Zoom)
				{
					vScrollbar.Maximum = vScrollbar.Minimum;
					vScrollbar.LargeChange = 0;
				}
				else
				{
					vScrollbar.Maximum = (Int32)Math.Round(ImgHeight  - Height / 2.0 + Value);
					vScrollbar.LargeChange = (Int32)Math.Round(Value);
				}
				vScrollbar.SmallChange = (Int32)Math.Round(Value/5.0);

				Value = (Width / ImgWidth) * (ImgWidth - Width);
				hScrollbar.Minimum = (Int32)Math.Round(Width / 2.0);
				if (oldSizeModeValue == SizeModeEnum.Zoom)
				{
					hScrollbar.Maximum = hScrollbar.Minimum;
					hScrollbar.LargeChange = 0;
				}
				else
				{
					hScrollbar.Maximum = (Int32)Math.Round(ImgWidth - Width / 2.0 + Value);
					hScrollbar.LargeChange = (Int32)Math.Round(Value);
				}
				hScrollbar.SmallChange = (Int32)Math.Round(Value/5.0);
			}
			catch (ArgumentOutOfRangeException) {}

			sizeMode = oldSizeModeValue;
			// Scroll bars are reset only when a fresh frame buffer was created.
			if (resizeFrameBuffer) ResetScrollbars();

			this.Invalidate();		// keep us up to date
		}





		// OnMsgReceived
		//
		//		Called by the hidden window associated with this control. Handles
		//		the hotkey messages registered for the trigger key: a key press
		//		starts capturing, and a key release after the latch interval stops it.
		public void OnMsgReceived(Message msg)
		{
			switch (msg.Msg)
			{
			case WinAPI.WM_HOTKEY:
                    // WParam identifies the hotkey, and the low word of LParam holds the modifier
                    // flags, with MOD_KEYUP marking a release.
                    if (msg.WParam == (IntPtr)HOTKEY_ID_IMG)
                    {
                        switch (((Int32)msg.LParam) & 0xFFFF)
                        {
                            case (Int32)WinAPI.HotkeyMod.MOD_NONE:

                                // A press while already capturing is ignored, so keyDownTickCount
                                // keeps the time of the press that started capture.
                                if (EnableCapture)
                                    break;

                                EnableCapture = true;
                                keyDownTickCount = Environment.TickCount;
                                break;


                            case ((Int32)WinAPI.HotkeyMod.MOD_KEYUP):

                                // A quick tap resets the count to zero, which leaves capture
                                // latched on. A later release then normally measures more than the
                                // interval and stops capture.
                                if (Environment.TickCount - keyDownTickCount > keyLatchInv)
                                {
                                    EnableCapture = false;
                                    break;
                                }
                                
                                keyDownTickCount = 0;
                                break;
                        }
                    }
					break;
			}
		}
	}
}
