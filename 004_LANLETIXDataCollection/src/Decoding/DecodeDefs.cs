/*
 * Declares the decoder DLL's entry points that the decoding control calls, and wraps the one call
 * whose argument needs a native layout. Each entry point returns a Result code. Scan results come
 * back through caller-supplied byte arrays and ref fields. decGetIntellImage copies the public
 * IntellImgDesc into the private sequential IntellImgRegion and passes it by reference.
 */
using System;
using System.Runtime.InteropServices;

namespace LANLETIX.DataCollection.Decoding
{
    /// <summary>The functions of the handheld's decoder DLL.</summary>
    internal static class DecodeDefs
    {
        /// <summary>
        /// Every import names this constant, so the decoder library is named in one place.
        /// </summary>
        private const string Dll = "decoder.dll";

        [DllImport(Dll)]
        internal static extern Result decConnect();

        [DllImport(Dll)]
        internal static extern Result decDisconnect();

        [DllImport(Dll)]
        internal static extern Result decGetEngineID(ref EngineID id);

        [DllImport(Dll)]
        internal static extern Result decGetImagerProperties(ref ImagerPropertiesStruct properties);

        [DllImport(Dll)]
        internal static extern Result decAimerOn(bool on);

        /// <summary>
        /// The barcode text goes into the caller's message array. The code id, AIM letter, AIM
        /// modifier and length come back through the ref parameters, the same set
        /// decGetAsyncDecodeResult fills.
        /// </summary>
        [DllImport(Dll)]
        internal static extern Result decDecodeOnKey(int timeout, byte[] message, ref byte codeId, ref byte aimLetter, ref byte aimModifier, ref int length, int triggerKey);

        [DllImport(Dll)]
        internal static extern Result decGetLastDecodeTime(ref int milliseconds);

        [DllImport(Dll)]
        internal static extern Result decInitAsyncDecode(IntPtr hImageThread);

        /// <summary>
        /// The asynchronous decode takes a timeout and a window handle. decGetAsyncDecodeResult
        /// then reads its outcome with the same fields as decDecodeOnKey.
        /// </summary>
        [DllImport(Dll)]
        internal static extern Result decAsyncDecode(int timeout, IntPtr hwndNotify);

        [DllImport(Dll)]
        internal static extern Result decGetAsyncDecodeResult(byte[] message, ref byte codeId, ref byte aimLetter, ref byte aimModifier, ref int length);

        [DllImport(Dll)]
        internal static extern Result decCancelAsyncDecode();

        /// <summary>
        /// Sequential layout keeps the fields in declaration order, so the struct passes as six
        /// ints, then the format, then reserved.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct IntellImgRegion
        {
            public int aspectRatio, offsetX, offsetY, width, height, resolution;
            public ImageFormat format;
            public int reserved;
        }

        /// <summary>
        /// EntryPoint lets this private import and the public wrapper share one name, telling them
        /// apart by the first parameter's type.
        /// </summary>
        [DllImport(Dll, EntryPoint = "decGetIntellImage")]
        private static extern Result decGetIntellImage(ref IntellImgRegion region, byte[] image, ref int imageLength);

        /// <summary>The image of a region around the last barcode; the region is handed over as the DLL's struct.</summary>
        internal static Result decGetIntellImage(IntellImgDesc desc, byte[] image, ref int imageLength)
        {
            // The fields are copied one by one from desc, so a field added to IntellImgDesc has to
            // be added here as well.
            var region = new IntellImgRegion
            {
                aspectRatio = desc.aspectRatio, offsetX = desc.offsetX, offsetY = desc.offsetY, width = desc.width,
                height = desc.height, resolution = desc.resolution, format = desc.format, reserved = desc.reserved,
            };
            return decGetIntellImage(ref region, image, ref imageLength);
        }
    }
}
