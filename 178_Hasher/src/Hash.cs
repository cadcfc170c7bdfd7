/*
 * Computes a file's SHA-256 digest as uppercase hex: Generate opens the file read-only, hashes the
 * whole stream, and ByteArrayToString formats the bytes.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using System.IO;

namespace Hasher
{
    public class Hash
    {
        public static string Generate(string path)
        {
            // Stays empty if opening or reading the file throws IOException or
            // UnauthorizedAccessException, because both are caught and ignored below.
            string hashString = "";
            using (var sha = SHA256.Create())
            {
                FileInfo file = new FileInfo(path);
                try
                {
                    using (FileStream stream = file.Open(FileMode.Open, FileAccess.Read))
                    {
                        stream.Position = 0;
                        hashString = ByteArrayToString(sha.ComputeHash(stream));
                    }
                }
                catch (IOException)
                {
                }
                catch (UnauthorizedAccessException)
                {
                }
            }

            return hashString;
        }

        static string ByteArrayToString(byte[] value)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < value.Length; i++)
            {
                // Each byte becomes two lowercase hex digits, so a 32-byte digest gives 64
                // characters before ToUpper.
                sb.Append(value[i].ToString("x2"));
            }
            return sb.ToString().ToUpper();
        }
    }
}
