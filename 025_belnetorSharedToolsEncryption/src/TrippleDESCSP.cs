/*
 * Converts strings to Base64 TripleDES ciphertext and back, using one key and IV held in static
 * fields shared by both methods. EncryptText UTF-8 encodes, encrypts through a CryptoStream over a
 * MemoryStream, then Base64 encodes. DecryptText reverses these steps and trims trailing zero
 * bytes.
 */
using System;
using System.Text;
using System.IO;
using System.Security.Cryptography;

namespace belnetor.Shared.Tools.Encryption
{
	public class TrippleDESCSP
	{
		private static byte[] Key = Convert.FromBase64String("UExBQ0VIT0xERVJfVFJJUExFREVTS0VZ");
		private static byte[] IV = Convert.FromBase64String("UExBQ0VIT0w=");
	
		public static string EncryptText(string data)
		{
			// Empty input returns empty without encrypting, and DecryptText mirrors this.
			if(data == String.Empty) return String.Empty;
			else
			{
				try
				{
					MemoryStream ms = new MemoryStream();
					CryptoStream encStream = new CryptoStream(ms, 
						new TripleDESCryptoServiceProvider().CreateEncryptor(Key, IV), CryptoStreamMode.Write);
					byte[] plainbyte = new UTF8Encoding().GetBytes(data);
					encStream.Write(plainbyte, 0, plainbyte.Length);
					// FlushFinalBlock writes the padded last block, so ToArray must come after it
					// or the output would lack that block.
					encStream.FlushFinalBlock();
					byte[] cryptbyte = ms.ToArray();
					encStream.Close();
					ms.Close();
					return Convert.ToBase64String(cryptbyte);
				}
				catch(System.Security.Cryptography.CryptographicException)
				{
					throw;
				}
			}
		}

		public static string DecryptText(string data)
		{
			if(data == String.Empty) return String.Empty;
			else
			{
				try
				{
					byte[] cryptbyte = Convert.FromBase64String(data);
					MemoryStream ms = new MemoryStream(cryptbyte);
					CryptoStream decStream = new CryptoStream(ms, new TripleDESCryptoServiceProvider().CreateDecryptor(Key, IV), CryptoStreamMode.Read);
					// The buffer is as long as the ciphertext, which includes padding, so bytes
					// past the plaintext stay zero.
					byte[] plainbyte = new byte[ms.Length];
					decStream.Read(plainbyte, 0, plainbyte.Length);
					int Trex = plainbyte.Length;
					// Counts back past trailing zeros. For example, a 16-byte buffer holding 11
					// plaintext bytes gives Trex 11. Zero characters at the end of the original
					// text are dropped too.
					for(int i=plainbyte.Length; i>0; i--)
					{
						if(plainbyte[i-1] != 0) 
						{
							break;
						}
						if(plainbyte[i-1] == 0) Trex --;
					}
					string result;
					result = new UTF8Encoding().GetString(plainbyte, 0, Trex);
					return result;
				}
				catch(System.Security.Cryptography.CryptographicException)
				{
					throw;
				}
			}
		}
	}
}
