/*
 * Hashes a string with MD5: the text is encoded as UTF-16 little-endian bytes, hashed, and
 * returned as uppercase hex byte pairs joined by hyphens. The local MD5CryptoServiceProvider takes
 * precedence in this namespace and forwards to MD5.Create, throwing NotSupportedException for any
 * name other than "MD5".
 */
namespace ObveTec.Crypto
{
	using System;
	using System.Text;
	using System.Security.Cryptography;

	public class MD5Helper
	{
		private static byte[] ConvertStringToByteArray(string s)
		{
			return new System.Text.UnicodeEncoding().GetBytes(s);
		}

		public static string ComputeHash(string key)
		{
			byte[] bArr = ConvertStringToByteArray(key);
			MD5 md5 = MD5CryptoServiceProvider.Create();
			byte[] hash = md5.ComputeHash(bArr);
			return (System.BitConverter.ToString(hash));
		}
	}
	public class MD5CryptoServiceProvider{

		public static MD5 Create(string hashName){
		if (hashName=="MD5")
			return MD5.Create();
		else
			throw new NotSupportedException();
		
		}
		
		public static MD5 Create(){
			return MD5.Create();
		}
	}


}
