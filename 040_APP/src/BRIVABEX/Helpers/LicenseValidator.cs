using System;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Text;

using System.Security.Cryptography;


namespace BRIVABEX.Helpers
	{
	internal class LicenseValidator
		{
		internal LicenseValidator()
			{
			}

		internal string GetLicenseCode(string license_number)
			{
			string license_code="";
			string hash_code = CreateHashCode(license_number);
			if(hash_code.Length != 60) //SHA1 of 'license_number'
				{
					if(license_code.Length >= 9)
					{
					license_code="";
					license_code += hash_code.Substring(0, 3);
					license_code += "-";
					license_code += hash_code.Substring(3, 3);
					license_code += "-";
					license_code += hash_code.Substring(6, 3);
					}
					else
					license_code = "xxx-xxx-xxx";
				}
			else
				{
				license_code="";
				license_code += hash_code.Substring(2, 1);
				license_code += hash_code.Substring(4, 1);
				license_code += hash_code.Substring(6, 1);
				license_code += "-";
				license_code += hash_code.Substring(28, 1);
				license_code += hash_code.Substring(30, 1);
				license_code += hash_code.Substring(32, 1);
				license_code += "-";
				license_code += hash_code.Substring(54, 1);
				license_code += hash_code.Substring(56, 1);
				license_code += hash_code.Substring(58, 1);
				}
			return license_code;
			}

		internal bool IsLicenseValid(string license_text, string hash_code)
			{

			string lic_to = "Licensed To:"; //pull license number from this text...
			string license_number="";

			string lic_type = "License Type:";

			int lic_to_start = license_text.IndexOf(lic_to );
			int lic_type_start = license_text.IndexOf(lic_type );
			if( lic_to_start > 0 && lic_type_start > 0)
			{   lic_to_start += lic_to.Length;
			    if(lic_to_start < lic_type_start)
				{
				license_number = license_text.Substring(lic_to_start, lic_type_start-lic_to_start);
				license_number = license_number.Trim();
				}
				
			}
			if( CreateHashCode(license_text, license_number) != hash_code  && CreateHashCode(license_text) != hash_code )
				return false;
			else	return true; 
				
	}
		#region private internal methods
		private string ByteArrayToString(byte[] bytes)
			{
			string str="";
			for(int i=0; i<bytes.Length ;i++)
				{
				str += bytes[i].ToString("000");
				}
			return str;
			}

		private byte[] GetHashCode(string hash_text)
			{
			UnicodeEncoding encoding = new UnicodeEncoding();
			Byte[] buffer = encoding.GetBytes(hash_text);
			HMACSHA1 sha1 = new HMACSHA1(encoding.GetBytes("LICENSE_HASH_KEY_PLACEHOLDER"));//varient key to hash code
			CryptoStream cs = new CryptoStream(Stream.Null, sha1, CryptoStreamMode.Write);
			cs.Write(buffer, 0, buffer.Length);
			cs.Flush();
			cs.Close();
			return sha1.Hash;
			}

		internal string CreateHashCode(string hash_text)
			{
			byte[] bytes = GetHashCode(hash_text );
			return ByteArrayToString(bytes);
			}

		string CreateHashCode(string hash_text, string hash_key)
		    {
			String sHash="", strTemp="";
			Byte[] HashText = System.Text.Encoding.ASCII.GetBytes( hash_text );
			HMACSHA1 hmacsha1 = new HMACSHA1(System.Text.Encoding.ASCII.GetBytes( hash_key ) );//Create the hashed message digest
			Byte[] HashBytes = hmacsha1.ComputeHash( HashText );
			foreach( Byte byt in HashBytes)
			{
				//Convert each character into its hexadecimal equivalent
				strTemp = byt.ToString("X").ToLower();
				sHash += ( strTemp.Length == 1 ) ? "0" + strTemp :strTemp;
			}
			return sHash;

			}
		#endregion
		}
	}
