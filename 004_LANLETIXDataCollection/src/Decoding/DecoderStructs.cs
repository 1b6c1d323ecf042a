/*
 * Holds the records passed to and from the DecodeDefs decoder calls: decode options, imager
 * properties, image-region descriptors and rectangles. ImagerProperties and Rect call into the
 * decoder from their parameterless constructors, so building one queries the decoder each time.
 * ImagerProperties copies its values into read-only fields, so an instance keeps the values read
 * when it was created.
 */
namespace LANLETIX.DataCollection.Decoding
{
	internal struct DecodeOptionsStruct
	{
		public int weight;
		public DecodeMode mode;
		public int range;
		public bool reverse;
		public int decodeLimit;
		public int searchLimit;

		/// <summary>
		/// Fills fixed starting values: weight 4, range 3, decode limit 800, search limit 400,
		/// standard mode and no reverse.
		/// </summary>
		public DecodeOptionsStruct(int n)
		{
			this.weight = 4;
			this.mode = DecodeMode.DM_STANDARD;
			this.range = 3;
			this.reverse = false;
			this.decodeLimit = 800;
			this.searchLimit = 400;
		}
	}

	/// <summary>
	/// The record decGetImagerProperties fills in by reference; -1 in any field means the call left
	/// that field unset.
	/// </summary>
	struct ImagerPropertiesStruct
	{
		public int size;
		public int engineid;
		public int rows;
		public int cols;
		public int bitsperpixel;
		public int rotation;
		public int xoffset;
		public int yoffset;
		public int ydepth;

		/// <summary>
		/// Every field except engineid starts at -1, so a field the decoder does not write can be
		/// told apart from a real value.
		/// </summary>
		public ImagerPropertiesStruct(int n)
		{
			size = -1;
			engineid = (int) EngineID.DECODE_ENGINE;
			rows = -1;
			cols = -1;
			bitsperpixel = -1;
			rotation = -1;
			xoffset = -1;
			yoffset = -1;
			ydepth = -1;
		}
	}

	/// <summary>
	/// CaptureIQImage sizes its image buffer from width and height, each multiplied by resolution.
	/// reserved is set to -1 by every constructor.
	/// </summary>
	public class IntellImgDesc
	{
		public int aspectRatio;
		public int offsetX;
		public int offsetY;
		public int width;
		public int height;
		public int resolution;
		public ImageFormat format;
		public int reserved;

		public IntellImgDesc()
		{
			this.reserved = -1;
		}
		/// <summary>
		/// Uses IF_RAW_BINARY as the format when none is given.
		/// </summary>
		public IntellImgDesc(int aspect, int x, int y, int w, int h, int res)
		{
			this.aspectRatio = aspect;
			this.offsetX = x;
			this.offsetY = y;
			this.width = w;
			this.height = h;
			this.resolution = res;
			this.format = ImageFormat.IF_RAW_BINARY;
			this.reserved = -1;
		}

		public IntellImgDesc(int aspect, int x, int y, int w, int h, int res, ImageFormat fmt)
		{
			this.aspectRatio = aspect;
			this.offsetX = x;
			this.offsetY = y;
			this.width = w;
			this.height = h;
			this.resolution = res;
			this.format = fmt;
			this.reserved = -1;
		}
	}

	public class Rect
	{
		public int left;
		public int top;
		public int right;
		public int bottom;

		/// <summary>
		/// Chooses the sensor area for the engine the decoder reports. right and bottom are
		/// inclusive pixel indexes: a 752 x 480 engine gives right 751 and bottom 479. Any engine
		/// not listed falls back to 640 x 480.
		/// </summary>
		public Rect()
		{
            EngineID eid = EngineID.NONE;
            DecodeDefs.decGetEngineID(ref eid);

            switch (eid)
            {
                case EngineID.IMAGER_IT4000_ENGINE:
                case EngineID.IMAGER_IT4100_ENGINE:
                case EngineID.IMAGER_IT4300_ENGINE:
                    this.left = 0;
                    this.top = 0;
                    this.right = 640 - 1;
                    this.bottom = 480 - 1;
                    break;

                case EngineID.IMAGER_IT5100_ENGINE:
                case EngineID.IMAGER_IT5300_ENGINE:
                case EngineID.IMAGER_IT5000_VGA_ENGINE:
			case EngineID.IMAGER_IT5000_VGA_PSOC_ENGINE:
                    this.left = 0;
                    this.top = 0;
                    this.right = 752 - 1;
                    this.bottom = 480 - 1;
                    break;

                default:
                    this.left = 0;
                    this.top = 0;
                    this.right = 640 - 1;
                    this.bottom = 480 - 1;
                    break;
            }
		}

        public Rect(int left, int top, int right, int bottom)
		{
			this.left = left;
			this.top = top;
			this.right = right;
			this.bottom = bottom;
		}
	}

    public class ImagerProperties
    {
        public readonly int  EngineID;
        public readonly int  NumberRows;
        public readonly int  NumberCols;
        public readonly int  BitsPerPixel;
        public readonly int  Rotation;

        /// <summary>
        /// Reads the properties from the decoder once, at construction. Any field the decoder
        /// leaves untouched keeps the -1 from ImagerPropertiesStruct.
        /// </summary>
        public ImagerProperties()
        {
            ImagerPropertiesStruct iProps = new ImagerPropertiesStruct(0);

            DecodeDefs.decGetImagerProperties(ref iProps);

            EngineID = iProps.engineid;
            NumberRows = iProps.rows;
            NumberCols = iProps.cols;
            BitsPerPixel = iProps.bitsperpixel;
            Rotation = iProps.rotation;
        }
    }


	public class LastImageAttributes
	{
		public readonly int  Size;
		public readonly int  Exposure;
		public readonly int  Gain;
        public readonly int  IllumValue;
        public readonly int  IllumMax;
        public readonly int  IllumClip;

		public LastImageAttributes()
		{
			this.Size = 0;
			this.Exposure = 0;
			this.Gain = 0;
            this.IllumValue = 0;
            this.IllumMax = 0;
            this.IllumClip = 0;
		}
	}
}
