using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using LANLETIX.DataCollection.Imaging;
using LANLETIX.DataCollection.WinCE.Imaging;

namespace DataCollectionExample
{
    static class ImageJob
    {
        /// <summary>
        /// image PROFILES OUTPUT: shows an image control in a window, connects it with the "Normal"
        /// profile of the PROFILES file, previews for a second, captures an image, crops it to its
        /// top left 480 x 360, inverts it, turns it upside down, writes a caption along its bottom
        /// and saves it as OUTPUT (.bmp, .jpg or .png).
        /// </summary>
        public static int Run(string[] args)
        {
            if (args.Length < 3)
            {
                Console.Error.WriteLine("usage: DataCollectionExample image PROFILES OUTPUT");
                return 1;
            }
            string ext = Path.GetExtension(args[2]).ToLowerInvariant();
            SaveFormat format = ext == ".png" ? SaveFormat.SF_PNG : ext == ".jpg" ? SaveFormat.SF_JPG : SaveFormat.SF_BMP;

            using (var form = new Form { Text = "Image", ClientSize = new Size(330, 250) })
            using (var imager = new ImageControl { Bounds = new Rectangle(5, 5, 320, 240), ConfigFilePath = args[1] })
            {
                form.Controls.Add(imager);
                form.Show();

                // Off the device the control makes no image of its own: it is handed an empty one
                // of the size a capture gives.
                nint empty = ImageDefs.imgCreateHDIBExt(640, 480, 255, 8);
                imager.CopyImage(empty);
                ImageDefs.imgUnloadHDIB(empty);

                imager.Connect();
                imager.EnableCapture = true;
                DateTime end = DateTime.Now.AddSeconds(1);
                while (DateTime.Now < end)
                {
                    Application.DoEvents();
                }
                imager.EnableCapture = false;

                imager.CropImage(0, 0, 480, 360);
                imager.InvertImage();
                imager.FlipImage(FlipMode.HORIZONTAL);
                imager.OverlayWithBuffer("captured, cropped, inverted, flipped", ImgAlignment.overlayBottom, 16, RasterOp.SRCCOPY);
                imager.SaveFile(args[2], format, 90);
                Console.WriteLine("saved " + ImageDefs.imgWidth(imager.ImageHandle) + " x " + ImageDefs.imgHeight(imager.ImageHandle)
                    + " image to " + args[2]);

                imager.Disconnect();
                form.Close();
            }
            return 0;
        }
    }
}
