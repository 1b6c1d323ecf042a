namespace LANLETIX.DataCollection.Imaging
{
	/// <summary>
	/// Result codes of the imaging library; imgOk is the only success.
	/// </summary>
	public enum ImgResult
	{
		imgOk = 0,
		imgErrorMemoryAllocation,
		imgErrorMemoryFree,
		imgErrorFileCreation,
		imgErrorFileWrite,
		imgErrorInvalidDIB,
		imgErrorUnknown,
		imgErrorInvalidParm,
		imgErrorAlreadyInitialized,
		imgErrorNotInitialized,
		imgErrorDuplicateProfile,
		imgErrorReadOnlyProfile,
		imgErrorProfileNotFound,
		imgErrorInvalidProfile,
		imgErrorAlreadyCapturing,
		imgErrorNotCapturing,
		imgErrorFileRead,
		imgErrorConfigFileRead
	}

	/// <summary>
	/// How the image is laid out in the control.
	/// </summary>
	public enum SizeModeEnum
	{
		Normal = 0,
		StretchImage,
		Zoom,
		CenterImage
	}

	/// <summary>
	/// Which scroll bars the control shows; Auto shows them when the image does not fit.
	/// </summary>
	public enum ScrollBarsEnum
	{
		Auto = 0,
		Both,
		Horizontal,
		Vertical
	}

	public enum DitherMode
	{
		DM_DITHER2 = 0,
		DM_DITHER16
	}

	/// <summary>
	/// HORIZONTAL and LAKE_REFLECT turn the image over its horizontal axis (top and bottom swap),
	/// VERTICAL and MIRROR_REFLECT over its vertical axis (left and right swap).
	/// </summary>
	public enum FlipMode
	{
		HORIZONTAL = 0,
		VERTICAL,
		LAKE_REFLECT,
		MIRROR_REFLECT
	}

	/// <summary>
	/// Number of colours of an image; the value is the count the library takes.
	/// </summary>
	public enum ColorDepth
	{
		COLORS_2 = 2,
		COLORS_16 = 16,
		COLORS_256 = 256
	}

	public enum SaveFormat
	{
		SF_BMP = 0,
		SF_JPG,
		SF_PNG
	}

	/// <summary>
	/// GDI raster operation codes.
	/// </summary>
	public enum RasterOp : uint
	{
		SRCCOPY = 0x00CC0020
	}

	/// <summary>
	/// Options the camera is initialised with (flags).
	/// </summary>
	public enum ImgProfileControl : uint
	{
		imgProfileBeepOnUnload = 0x1
	}

	/// <summary>
	/// Where the library writes its debug output.
	/// </summary>
	public enum ImgDebugOut
	{
		imgDbgOutLogfile = 1
	}

	public enum ImgCaptureType
	{
		imgPreview = 0,
		imgFull
	}

	/// <summary>
	/// Exposure mode of the imager; the library keeps the number.
	/// </summary>
	public enum ImgExposureMode
	{
	}

	/// <summary>
	/// Exposure setting to read or write; the library keeps one value per number.
	/// </summary>
	public enum ImgExposureField
	{
	}

	/// <summary>
	/// Kind of imager fitted; Nonexistent when none is attached or detected.
	/// </summary>
	public enum ImagerTypes
	{
		Nonexistent = 0
	}

	/// <summary>
	/// Where an overlay is placed in the image.
	/// </summary>
	public enum ImgAlignment
	{
		overlayTop = 0,
		overlayBottom
	}

	/// <summary>
	/// Which rank (0 to 8) of a 3 x 3 neighbourhood, sorted by grey level, the rank filter keeps.
	/// </summary>
	public enum FilterRank
	{
	}

	/// <summary>
	/// Hardware key that triggers a capture, as a virtual key code; 0 is none.
	/// </summary>
	public enum TriggerKeyEnum
	{
	}
}
