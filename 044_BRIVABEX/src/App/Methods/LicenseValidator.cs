/*
 * Computes and checks a keyed HMAC-SHA1 of license text, written as decimal byte values separated
 * by single spaces. GetHashCode produces that string, and IsLicenseValid recomputes the HMAC and
 * compares it with a parsed one.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace BRIVABEX.App.Methods
{
	internal class LicenseValidator
	{
		private string keyphrase =  "LICENSE_KEY_PHRASE_PLACEHOLDER";

		internal LicenseValidator()
		{
		}

		/// <summary>
		/// Returns the 20-byte HMAC as text, e.g. bytes 7 and 255 give "7 255".
		/// </summary>
		internal string GetHashCode(string license_text)
		{
			string s = "";
			byte[] enc = CreateHashCode(license_text);
			s = ByteArrayToString(enc);
			return s;
		}

		internal bool IsLicenseValid(string license_text, string hash_code)
		{
			bool b = false;

			byte[] enc_hash = StringToByteArray(hash_code);
			byte[] enc_check = CreateHashCode(license_text);

			b = true;
			// Compares only over the computed hash length and stops at the first differing byte.
			for (int i=0; i<enc_check.Length; i++)
			{
				if (enc_check[i] != enc_hash[i])
				{
					b = false;
					break;
				}
			}

			return b;
		}

		private byte[] CreateHashCode(string license_text)
		{
			UnicodeEncoding encoding = new UnicodeEncoding();
			byte[] licensetextBytes = encoding.GetBytes(license_text);
			byte[] keyBytes = encoding.GetBytes(keyphrase);

			// Compute the hash value from the license text and return it.
			HMACSHA1 hmacsha1 = new HMACSHA1(keyBytes);
			// Writing through a CryptoStream into Stream.Null feeds the bytes to the HMAC; closing
			// the stream finalises it so Hash can be read.
			CryptoStream cs = new CryptoStream(Stream.Null, hmacsha1, CryptoStreamMode.Write);
			cs.Write(licensetextBytes, 0, licensetextBytes.Length);
			cs.Flush();
			cs.Close();
			return hmacsha1.Hash;
		}

		private byte[] StringToByteArray(string hash_code)
		{
			// Byte.Parse throws on a token outside 0-255, and also on the empty tokens that
			// doubled spaces produce.
			string[] byte_strings = hash_code.Split(' ');
			byte[] byte_array = new byte[byte_strings.Length];

			for (int i = 0; i<byte_strings.Length; i++)
			{
				byte_array[i] = Byte.Parse(byte_strings[i]);
			}

			return byte_array;
		}

		private string ByteArrayToString(byte[] arr)
		{
			string s = "";
			for (int i = 0; i<arr.Length; i++)
			{
				if (i > 0)
					s = s + " ";
				s = s + arr[i].ToString();
			}
			return s;
		}
	}
}
