// Stand-in for the LitS3CF20 S3 client's Credentials, the device's account sign-in against the S3 store under LITS3_ROOT.
//
// LITS3_ROOT/users.txt holds the store's accounts, one a line, fields split by TAB:
//     user <TAB> password <TAB> access key ID <TAB> secret access key
// Empty lines and lines starting with "#" are skipped. The sign-in checks the user (exact case)
// and the password against it and hands back that line's key pair.
// The blob that Credentials stores through GetFileStream is four lines:
//     user, SHA-256 of the password (hex), access key ID, secret access key.
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace LitS3CF20.S3
{
    public class GetFileStreamEventArgs : EventArgs
    {
        public GetFileStreamEventArgs(bool isRead) { IsRead = isRead; }
        /// <summary>True when the stored blob is to be read, False when it is to be written.</summary>
        public bool IsRead { get; private set; }
        public Stream FileStream { get; set; }
        public bool Handled { get; set; }
    }

    public class PromptUserPwdEventArgs : EventArgs
    {
        public string User { get; set; }
        public string Pwd { get; set; }
        public bool Handled { get; set; }
        /// <summary>Ask for the signed-in credentials to be written back through GetFileStream.</summary>
        public bool Store { get; set; }
    }

    public class Credentials
    {
        public enum Credentials_Loaded
        {
            Loaded,
            Loaded_Nothing,
            User_Not_Found,
            Pwd_Invalid,
            Web_Fail,
            Time_Fail,
            No_Credientials_Found
        }

        public event EventHandler<GetFileStreamEventArgs> GetFileStream;
        public event EventHandler<PromptUserPwdEventArgs> PromptUserPwd;

        private string m_pwdhash;

        public bool IsLoaded { get; private set; }
        public string User { get; private set; }
        public string AccessKeyID { get; private set; }
        public string SecretAccessKey { get; private set; }

        /// <summary>True when pwd is the password of the loaded credentials.</summary>
        public bool IsPWD(string pwd)
        {
            return IsLoaded && Hash(pwd) == m_pwdhash;
        }

        /// <summary>
        /// Loads the stored blob; without one, asks for a user and password and signs in against
        /// the store's users.txt, storing the result when the prompt asks for it.
        /// </summary>
        public Credentials_Loaded TryLoad()
        {
            Credentials_Loaded res = Load();
            Console.Error.WriteLine("LitS3CF20: Credentials.TryLoad " + res + (IsLoaded ? " " + User : ""));
            return res;
        }

        private Credentials_Loaded Load()
        {
            IsLoaded = false;
            var read = new GetFileStreamEventArgs(true);
            if (GetFileStream != null) GetFileStream(this, read);
            if (read.Handled && read.FileStream != null)
            {
                string blob;
                using (var r = new StreamReader(read.FileStream, Encoding.Default)) blob = r.ReadToEnd();
                string[] f = blob.Replace("\r", "").Split('\n');
                if (f.Length >= 4 && f[0] != "")
                {
                    Set(f[0], f[1], f[2], f[3]);
                    return Credentials_Loaded.Loaded;
                }
            }

            var prompt = new PromptUserPwdEventArgs();
            if (PromptUserPwd != null) PromptUserPwd(this, prompt);
            if (!prompt.Handled || string.IsNullOrEmpty(prompt.User)) return Credentials_Loaded.Loaded_Nothing;

            string root;
            try { root = S3Service.Root(); }
            catch (System.Net.WebException) { return Credentials_Loaded.Web_Fail; }
            if (!File.Exists(Path.Combine(root, "users.txt"))) return Credentials_Loaded.No_Credientials_Found;
            if (TimeDifference.IsLarge(StoreClock(root) - DateTime.UtcNow)) return Credentials_Loaded.Time_Fail;

            foreach (string[] u in ReadUsers(root))
            {
                if (u[0] != prompt.User) continue;
                if (u[1] != (prompt.Pwd ?? "")) return Credentials_Loaded.Pwd_Invalid;
                Set(u[0], Hash(u[1]), u[2], u[3]);
                if (prompt.Store) Store();
                return Credentials_Loaded.Loaded;
            }
            return Credentials_Loaded.User_Not_Found;
        }

        private void Set(string user, string pwdhash, string key, string secret)
        {
            User = user;
            m_pwdhash = pwdhash;
            AccessKeyID = key;
            SecretAccessKey = secret;
            IsLoaded = true;
        }

        /// <summary>Writes the blob into the stream GetFileStream hands out, and closes it.</summary>
        private void Store()
        {
            var write = new GetFileStreamEventArgs(false);
            if (GetFileStream != null) GetFileStream(this, write);
            if (!write.Handled || write.FileStream == null) return;
            byte[] b = Encoding.Default.GetBytes(User + "\n" + m_pwdhash + "\n" + AccessKeyID + "\n" + SecretAccessKey);
            write.FileStream.Write(b, 0, b.Length);
            write.FileStream.Close();
        }

        internal static IEnumerable<string[]> ReadUsers(string root)
        {
            string file = Path.Combine(root, "users.txt");
            if (!File.Exists(file)) yield break;
            foreach (string line in File.ReadAllLines(file))
            {
                if (line.Length == 0 || line.StartsWith("#")) continue;
                string[] f = line.Split('\t');
                if (f.Length >= 4) yield return f;
            }
        }

        /// <summary>The store's clock: the time it stamps on a file written into it now.</summary>
        private static DateTime StoreClock(string root)
        {
            string probe = Path.Combine(root, ".clock");
            File.WriteAllText(probe, "");
            return File.GetLastWriteTimeUtc(probe);
        }

        private static string Hash(string pwd)
        {
            using (var sha = SHA256.Create())
            {
                var sb = new StringBuilder();
                foreach (byte b in sha.ComputeHash(Encoding.UTF8.GetBytes(pwd ?? ""))) sb.Append(b.ToString("x2"));
                return sb.ToString();
            }
        }
    }
}
