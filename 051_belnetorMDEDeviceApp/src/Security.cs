/*
 * Finds X.509 certificates in the current user's personal store by thumbprint and encrypts or
 * decrypts short strings with their RSA keys. The constructor fills ClientCertificate with the
 * fixed thumbprint plus an issuer filter. EncryptMessage needs only the public key, rebuilt from
 * the certificate's modulus; DecryptMessage needs the certificate's private key. Plaintext is
 * UTF-8 and ciphertext travels as Base64.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography;

namespace belnetor.MDE.Device.App
{
	internal class Security
	{
		#region Certificates
		public string ClientCertThumbprintWithSpaces
		{ get { return "f24866a345238d6c87f3dad2c1b30e9638a81035"; } }

        public string ClientCertThumbprint
		{ get { return "f24866a345238d6c87f3dad2c1b30e9638a81035"; } }
        public X509Certificate ClientCertificate;
		#endregion // Certificates

		#region Konstruktor
        public Security()
        {
			ClientCertificate = GetCertificate("CN=device-server.example", ClientCertThumbprint);
		}
		#endregion // Konstruktor

		#region GetCertificate
		/// <summary>
		/// Find with validOnly true returns only certificates that pass validation; with no match,
		/// certColl[0] throws.
		/// </summary>
		public static X509Certificate GetCertificate(string thumbprint)
		{
			#region Version1

			X509Store s = new X509Store(StoreName.My, StoreLocation.CurrentUser);
			s.Open(OpenFlags.ReadOnly);
			X509Certificate2Collection certColl = s.Certificates.Find(X509FindType.FindByThumbprint, thumbprint, true);
			s.Close();
			return certColl[0];
 
			#endregion // Version1
		}
		
		/// <summary>
		/// Returns the first matching certificate whose issuer name equals issuerName exactly, or
		/// null when none matches or any step throws.
		/// </summary>
		public X509Certificate GetCertificate(string issuerName, string thumbprint)
		{
			X509Certificate foundcert = null;
			try
			{
				X509Store s = new X509Store(StoreName.My, StoreLocation.CurrentUser);
				s.Open(OpenFlags.ReadOnly);
				X509Certificate2Collection certColl = s.Certificates.Find(X509FindType.FindByThumbprint, thumbprint, true);


				int i = certColl.Count;

				foreach (X509Certificate2 cert in certColl)
				{
					string issuer = cert.GetIssuerName();
					if (issuer == issuerName)
					{
						foundcert = cert;
						break;
					}
				}
				s.Close();

				
				return foundcert;

			}
			catch (Exception)
			{
				return null;
			}
		}
		#endregion //GetCertificate

		#region Encryption/Decryption

		// Public key encryption
		public string EncryptMessage(string str_msg, X509Certificate cert)
		{
			RSACryptoServiceProvider rsa = signingCertificateGetPublicKey(cert);

			// Plaintext:
			byte[] plaintext = System.Text.Encoding.UTF8.GetBytes(str_msg);

			// Encrypt data
			byte[] ciphertext = rsa.Encrypt(plaintext, false);


			return Convert.ToBase64String(ciphertext);
		}
		
		// Private key decryption
		public string DecryptMessage(string encryptd_message, X509Certificate cert)
		{
			// The as cast yields null when the certificate has no private key of this provider
			// type.
			RSACryptoServiceProvider rsa = new X509Certificate2(cert).PrivateKey as RSACryptoServiceProvider;
		    
			//     Decrypt to plaintext
			byte[] ciphertext = Convert.FromBase64String(encryptd_message);
            byte[] newplaintext = rsa.Decrypt(ciphertext, false);

            return System.Text.Encoding.UTF8.GetString(newplaintext, 0, newplaintext.Length);
		}

		private RSACryptoServiceProvider signingCertificateGetPublicKey(X509Certificate cert) 
		{
			// Retrieve the public key from the cert
			RSACryptoServiceProvider key = new RSACryptoServiceProvider();
			RSAParameters param = new RSAParameters();

			param.Modulus = ((RSA)new X509Certificate2(cert).PublicKey.Key).ExportParameters(false).Modulus;
			// Only the modulus is copied from the certificate; the exponent is set from this fixed
			// value.
			param.Exponent = new byte[3] { 1, 0, 1 };

			key.ImportParameters(param);
			return key;
		}
		#endregion Encryption/Decryption
	}
}
