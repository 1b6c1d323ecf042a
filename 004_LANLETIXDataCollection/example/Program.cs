using System;
using LANLETIX.DataCollection.Decoding;
using LANLETIX.DataCollection.PDTDecoding;

namespace DataCollectionExample
{
    static class Program
    {
        /// <summary>
        /// scan: scans until the decoder reads nothing more (LANLETIX_SCANS names the barcodes it
        /// sees) and prints each barcode with its code id and AIM identifier.
        /// </summary>
        [STAThread]
        static int Main(string[] args)
        {
            string job = args.Length > 0 ? args[0] : "";
            if (job == "image") return ImageJob.Run(args);
            if (job == "scan")
            {
                using (var scanner = new DecodeControl())
                {
                    bool read = true;
                    scanner.DecodeEvent += (sender, e) =>
                    {
                        DecodeMsg m = e.DecodeMsg;
                        read = m.rResult == Result.RESULT_SUCCESS;
                        if (read)
                        {
                            Console.WriteLine(m.pchMessage + "\tcode id " + m.chCodeID + ", AIM ]" + m.chSymLetter + m.chSymModifier);
                        }
                    };
                    while (read)
                    {
                        scanner.ScanBarcode();
                    }
                }
                return 0;
            }
            Console.Error.WriteLine("usage: DataCollectionExample scan");
            return 1;
        }
    }
}
