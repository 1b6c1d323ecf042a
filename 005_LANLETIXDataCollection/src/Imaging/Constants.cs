/*
 * Defines the exception raised for imaging result codes and the sequential-layout bitmap
 * structures handed to the Windows CE drawing API. ImageException stores an ImgResult with either
 * a caller-supplied message or one mapped from the code by ImgResultToString. BITMAPINFO builds an
 * 8-bit header plus a grayscale palette in which entry i has blue, green and red all equal to i,
 * and copies that palette to unmanaged memory.
 */
using System;
using System.Runtime.InteropServices;

namespace LANLETIX.DataCollection.Imaging
{
	public class ImageException: Exception
	{
		/// <summary>
		/// The code is kept apart from the message, so callers can branch on ResultCode even when a
		/// custom message was given.
		/// </summary>
		private ImgResult imgResult;

		internal ImageException(ImgResult imgResult): base(ImgResultToString(imgResult)) 
		{
			this.imgResult = imgResult;
		}

		internal ImageException(ImgResult imgResult, string errorMessage): base (errorMessage) 
		{
			this.imgResult = imgResult;
		}
			
		public ImgResult ResultCode
		{
			get { return imgResult; }
		}

		/// <summary>
		/// Turns a result code into readable text; imgOk and any code not listed give an empty
		/// string.
		/// </summary>
		protected static string ImgResultToString(ImgResult imgResult)
		{
			switch (imgResult)
			{
				case ImgResult.imgOk: return "";
				case ImgResult.imgErrorMemoryAllocation: return "Memory allocation error";
				case ImgResult.imgErrorMemoryFree: return "Memory deallocation error";
				case ImgResult.imgErrorFileCreation: return "File creation error";
				case ImgResult.imgErrorFileWrite: return "File write error";
				case ImgResult.imgErrorInvalidDIB: return "Invalid HDIB parameter";
				case ImgResult.imgErrorUnknown: return "Unknown error"; 
				case ImgResult.imgErrorInvalidParm: return "Invalid parameter";
				case ImgResult.imgErrorAlreadyInitialized: return "Already connected to the scan engine";
				case ImgResult.imgErrorNotInitialized: return "Not connected to the scan engine";
				case ImgResult.imgErrorDuplicateProfile: return "Duplicate profile";
				case ImgResult.imgErrorReadOnlyProfile: return "Profile read-only";
				case ImgResult.imgErrorProfileNotFound: return "Profile not found";
				case ImgResult.imgErrorInvalidProfile: return "Invalid or corrupt profile";
				case ImgResult.imgErrorAlreadyCapturing: return "Already capturing";
				case ImgResult.imgErrorNotCapturing: return "Not capturing";
				case ImgResult.imgErrorFileRead: return "File read error";
				case ImgResult.imgErrorConfigFileRead: return "Error reading configuration file";
				default: return "";
			}
		}
	}
	

	// Windows CE drawing API structures

	[StructLayout(LayoutKind.Sequential)]
	internal struct BITMAPINFOHEADER 
	{
		public uint biSize;
		public int biWidth;
		public int biHeight;
		public ushort biPlanes;
		public ushort biBitCount;
		public uint biCompression;
		public uint biSizeImage;
		public int biXPelsPerMeter;
		public int biYPelsPerMeter;
		public uint biClrUsed;
		public uint biClrImportant;

		/// <summary>
		/// Builds the header for an uncompressed 8-bit bitmap; for example, 641 x 480 gives
		/// 644-byte rows and a biSizeImage of 309120.
		/// </summary>
		public BITMAPINFOHEADER(int width, int height)
		{
			// 40 is the byte size of the eleven fields in sequence: 4+4+4+2+2+4+4+4+4+4+4.
			biSize = 40;
			biWidth = width;
			biHeight = height;
			biPlanes = 1;
			biBitCount = 8;
			biCompression = 0;	// always zero for windows
			// Each 8-bit row is padded to a multiple of 4 bytes, as DIB rows are.
			biSizeImage = (uint)((width + 3) / 4 * 4) * (uint)height;
			biXPelsPerMeter = 0;
			biYPelsPerMeter = 0;
			biClrUsed = 256;	// full 8-bit palette
			biClrImportant = 0;	// always zero
		}
	}
	
	[StructLayout(LayoutKind.Sequential)]
	internal struct RGBQUAD
	{
		public byte	rgbBlue;
		public byte	rgbGreen;
		public byte	rgbRed;
		byte rgbReserved;

		/// <summary>
		/// Sets all four bytes, the reserved one included, to the same value, which gives a gray
		/// palette entry.
		/// </summary>
		public RGBQUAD(byte val)
		{
			rgbBlue = val;
			rgbGreen = val;
			rgbRed = val;
			rgbReserved = val;
		}
	}
	
	/// <summary>
	/// Carries the header, a managed copy of the palette bytes and a pointer to an unmanaged copy
	/// of the same bytes.
	/// </summary>
	struct BITMAPINFO
	{
		public BITMAPINFOHEADER	bmiHeader;
		public IntPtr bmiColors;
		public byte[] colors;

		public BITMAPINFO(int width, int height, int numColors)
		{
			// Counts above 256 are clamped to fit the 256-entry palette the header declares; for
			// example, 300 becomes 256 and yields a 1024-byte palette.
			if (numColors > 256)
				numColors = 256;

			bmiHeader = new BITMAPINFOHEADER(width, height);
			// Replaces the constant 40 from the header constructor with the marshalled size of the
			// struct.
			bmiHeader.biSize = (uint)Marshal.SizeOf(bmiHeader);
			colors = new byte[numColors * 4];

			for (int i = 0; i < numColors; i++)
			{
				// Each 4-byte entry is blue, green, red, reserved; the reserved byte keeps its
				// default of zero.
				colors[i*4] = (byte)i;
				colors[i*4+1] = (byte)i;
				colors[i*4+2] = (byte)i;
			}

			// The palette is copied into unmanaged memory, whose address the drawing API takes;
			// whoever passes it on frees it with Marshal.FreeHGlobal.
			bmiColors = Marshal.AllocHGlobal(colors.Length);
			Marshal.Copy(colors, 0, bmiColors, colors.Length);
		}
	}
}
