// Stand-in for the LitS3CF20 S3 client's S3Service and ListEntry: buckets and objects are folders and files under LITS3_ROOT.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace LitS3CF20.S3
{
    /// <summary>One object found by ListObjects; Name is its key without the prefix asked for.</summary>
    public class ListEntry
    {
        public ListEntry(string name) { Name = name; }
        public string Name { get; private set; }
    }

    /// <summary>A request the store refused; TimeDifference is the store clock minus the local clock when it was off.</summary>
    public class S3Exception : Exception
    {
        public S3Exception(string code, string message) : base(code + ": " + message) { }
        public TimeSpan? TimeDifference { get; set; }
    }

    /// <summary>
    /// The store is the folder named by LITS3_ROOT: bucket B and key "a/b/c.txt" are the file
    /// LITS3_ROOT/B/a/b/c.txt. Requests are signed by AccessKeyID and SecretAccessKey, which must
    /// match a line of LITS3_ROOT/users.txt (see Credentials for its format).
    /// </summary>
    public class S3Service
    {
        public string AccessKeyID { get; set; }
        public string SecretAccessKey { get; set; }

        internal static string Root()
        {
            string root = Environment.GetEnvironmentVariable("LITS3_ROOT");
            if (string.IsNullOrEmpty(root) || !Directory.Exists(root))
                throw new System.Net.WebException("The S3 store (LITS3_ROOT) cannot be reached.");
            return root;
        }

        private void Authorize()
        {
            foreach (string[] u in Credentials.ReadUsers(Root()))
                if (u[2] == AccessKeyID)
                {
                    if (u[3] != SecretAccessKey) throw new S3Exception("SignatureDoesNotMatch", "The secret key does not match.");
                    return;
                }
            throw new S3Exception("InvalidAccessKeyId", "The access key is not known: " + AccessKeyID);
        }

        private string BucketPath(string bucketName)
        {
            Authorize();
            string b = Path.Combine(Root(), bucketName);
            if (string.IsNullOrEmpty(bucketName) || bucketName.Contains("/") || !Directory.Exists(b))
                throw new S3Exception("NoSuchBucket", "The bucket does not exist: " + bucketName);
            return b;
        }

        private string ObjectPath(string bucketName, string key)
        {
            string b = BucketPath(bucketName);
            foreach (string part in key.Split('/'))
                if (part == ".." || part == ".") throw new S3Exception("InvalidKey", key);
            return Path.Combine(b, key.Replace('/', Path.DirectorySeparatorChar));
        }

        private string ExistingObject(string bucketName, string key)
        {
            string f = ObjectPath(bucketName, key);
            if (!File.Exists(f)) throw new S3Exception("NoSuchKey", "The key does not exist: " + key);
            return f;
        }

        /// <summary>The objects whose keys start with prefix and hold no further "/" after it.</summary>
        public IList<ListEntry> ListObjects(string bucketName, string prefix)
        {
            Log("ListObjects", bucketName, prefix);
            prefix = prefix ?? "";
            int cut = prefix.LastIndexOf('/');
            string dir = Path.Combine(BucketPath(bucketName), prefix.Substring(0, cut + 1).Replace('/', Path.DirectorySeparatorChar));
            string start = prefix.Substring(cut + 1);
            var list = new List<ListEntry>();
            if (Directory.Exists(dir))
            {
                string[] files = Directory.GetFiles(dir);
                Array.Sort(files, StringComparer.Ordinal);
                foreach (string f in files)
                {
                    string n = Path.GetFileName(f);
                    if (n.StartsWith(start, StringComparison.Ordinal)) list.Add(new ListEntry(n.Substring(start.Length)));
                }
            }
            return list;
        }

        public string GetObjectString(string bucketName, string key)
        {
            Log("GetObjectString", bucketName, key);
            return File.ReadAllText(ExistingObject(bucketName, key), Encoding.UTF8);
        }

        public Stream GetObjectStream(string bucketName, string key)
        {
            Log("GetObjectStream", bucketName, key);
            return new MemoryStream(File.ReadAllBytes(ExistingObject(bucketName, key)));
        }

        /// <summary>Writes the object; the file's time is the store's clock, and a write the store dates more than 15 minutes away from the local clock is refused.</summary>
        public void AddObjectString(string data, string bucketName, string key)
        {
            Log("AddObjectString", bucketName, key);
            string f = ObjectPath(bucketName, key);
            Directory.CreateDirectory(Path.GetDirectoryName(f));
            File.WriteAllText(f, data ?? "", new UTF8Encoding(false));
            TimeSpan skew = File.GetLastWriteTimeUtc(f) - DateTime.UtcNow;
            if (TimeDifference.IsLarge(skew))
            {
                File.Delete(f);
                throw new S3Exception("RequestTimeTooSkewed", "The difference between the request time and the store's time is too large.") { TimeDifference = skew };
            }
        }

        public void DeleteObject(string bucketName, string key)
        {
            Log("DeleteObject", bucketName, key);
            string f = ObjectPath(bucketName, key);
            if (File.Exists(f)) File.Delete(f);
        }

        private static void Log(string call, string bucket, string key)
        {
            Console.Error.WriteLine("LitS3CF20: " + call + " " + bucket + "/" + key);
        }
    }

    /// <summary>Clock checks for failed requests.</summary>
    public static class TimeDifference
    {
        /// <summary>The store's clock minus the local clock carried by a refused request, else zero.</summary>
        public static TimeSpan GetTimeDifference(Exception ex)
        {
            var s3 = ex as S3Exception;
            return (s3 != null && s3.TimeDifference.HasValue) ? s3.TimeDifference.Value : TimeSpan.Zero;
        }

        /// <summary>True when the clocks differ by more than the 15 minutes a signed request may be off.</summary>
        public static bool IsLarge(TimeSpan difference)
        {
            return Math.Abs(difference.TotalMinutes) > 15;
        }
    }
}
