/*
 * Encrypts a string to Base64 and back using Triple DES in ECB mode with PKCS7 padding and a fixed
 * key string held in each method. The useHashing flag chooses how the key bytes are made and must
 * match between Encrypt and Decrypt, otherwise decryption throws or yields different text.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace KeyMapPdf
{
    public class Enhance3D
    {
        public Enhance3D()
        {
        }

        public string Encrypt(string toEncrypt, bool useHashing)
        {
            byte[] keyArray;
            byte[] toEncryptArray = System.Text.UTF8Encoding.UTF8.GetBytes(toEncrypt);

            string key = "<encryption-key>";

            // With hashing, the 16-byte MD5 digest of the key string becomes a two-key Triple DES
            // key; without it, the raw UTF-8 bytes are used and must be 16 or 24 bytes long, or
            // setting Key throws.
            if (useHashing)
            {
                MD5CryptoServiceProvider hashmd5 = new MD5CryptoServiceProvider();
                keyArray = hashmd5.ComputeHash(System.Text.UTF8Encoding.UTF8.GetBytes(key));

                hashmd5.Clear();
            }
            else
            {
                keyArray = System.Text.UTF8Encoding.UTF8.GetBytes(key);
            }

            TripleDESCryptoServiceProvider tdes = new TripleDESCryptoServiceProvider();

            tdes.Key = keyArray;
            tdes.Mode = CipherMode.ECB;
            tdes.Padding = PaddingMode.PKCS7;

            ICryptoTransform cTransform = tdes.CreateEncryptor();

            byte[] resultArray = cTransform.TransformFinalBlock(toEncryptArray, 0, toEncryptArray.Length);

            tdes.Clear();

            return Convert.ToBase64String(resultArray, 0, resultArray.Length);
        }

        public string Decrypt(string cipherString, bool useHashing)
        {
            byte[] keyArray;
            // Input must be valid Base64, or FromBase64String throws FormatException.
            byte[] toEncryptArray = Convert.FromBase64String(cipherString);

            string key = "<encryption-key>";

            if (useHashing)
            {
                MD5CryptoServiceProvider hashmd5 = new MD5CryptoServiceProvider();
                keyArray = hashmd5.ComputeHash(System.Text.UTF8Encoding.UTF8.GetBytes(key));
                hashmd5.Clear();
            }

            else
            {
                keyArray = System.Text.UTF8Encoding.UTF8.GetBytes(key);
            }

            TripleDESCryptoServiceProvider tdes = new TripleDESCryptoServiceProvider();
            tdes.Key = keyArray;
            tdes.Mode = CipherMode.ECB;
            tdes.Padding = PaddingMode.PKCS7;

            ICryptoTransform cTransform = tdes.CreateDecryptor();

            byte[] resultArray = cTransform.TransformFinalBlock(toEncryptArray, 0, toEncryptArray.Length);

            tdes.Clear();
            // The output is decoded as UTF-8, matching the encoding Encrypt used.
            return UTF8Encoding.UTF8.GetString(resultArray);
        }

    }
}
