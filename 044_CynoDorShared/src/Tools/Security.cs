namespace CynoDor.Shared.Tools
{
	using System;
	using System.IO;
	using System.Security.Cryptography;
	using System.Text;

	/// <summary>
	/// The security.
	/// </summary>
	public class Security
	{
		#region Constants and Fields

		/// <summary>
		/// The dbmspwd key.
		/// </summary>
		private const string DbmsPwdKey = "CHANGEME";

		#endregion

		#region Public Methods

		/// <summary>
		/// Entschlüsseln.
		/// </summary>
		/// <param name="stringToDecrypt">
		/// The string to decrypt.
		/// </param>
		/// <returns>
		/// The <see cref="string"/>.
		/// </returns>
		public static string DecryptDbms(string stringToDecrypt)
		{
			return Decrypt(stringToDecrypt, DbmsPwdKey);
		}

		/// <summary>
		/// The decrypt.
		/// </summary>
		/// <param name="stringToDecrypt">
		/// The string to decrypt.
		/// </param>
		/// <param name="encryptionKey">
		/// The encryption key.
		/// </param>
		/// <returns>
		/// The <see cref="string"/>.
		/// </returns>
		public static string Decrypt(string stringToDecrypt, string encryptionKey)
		{
			if (string.IsNullOrEmpty(stringToDecrypt))
			{
				return string.Empty;
			}

			var rgbIv = new byte[8] { 0x0A, 0x14, 0x1E, 0x28, 0x32, 0x3C, 0x46, 0x50 };

			try
			{
				encryptionKey = encryptionKey.Length > 7 ? encryptionKey.Substring(0, 8) : encryptionKey.PadRight(8);

				byte[] rgbKey = Encoding.UTF8.GetBytes(encryptionKey);

				var dCsp = new DESCryptoServiceProvider();

				byte[] inputByteArray = Convert.FromBase64String(stringToDecrypt);

				var ms = new MemoryStream();
				var cs = new CryptoStream(ms, dCsp.CreateDecryptor(rgbKey, rgbIv), CryptoStreamMode.Write);
				cs.Write(inputByteArray, 0, inputByteArray.Length);
				cs.FlushFinalBlock();
				return Encoding.UTF8.GetString(ms.ToArray());
			}
			catch (Exception)
			{
				return string.Empty;
			}
		}

		/// <summary>
		/// Verschlüsseln.
		/// </summary>
		/// <param name="stringToEncrypt">
		/// The string to encrypt.
		/// </param>
		/// <returns>
		/// The <see cref="string"/>.
		/// </returns>
		public static string EncryptDbms(string stringToEncrypt)
		{
			return Encrypt(stringToEncrypt, DbmsPwdKey);
		}

		/// <summary>
		/// The encrypt.
		/// </summary>
		/// <param name="stringToEncrypt">
		/// The string to encrypt.
		/// </param>
		/// <param name="encryptionKey">
		/// The encryption key.
		/// </param>
		/// <returns>
		/// The <see cref="string"/>.
		/// </returns>
		public static string Encrypt(string stringToEncrypt, string encryptionKey)
		{
			var rgbIv = new byte[8] { 0x0A, 0x14, 0x1E, 0x28, 0x32, 0x3C, 0x46, 0x50 };

			try
			{
				encryptionKey = encryptionKey.Length > 7 ? encryptionKey.Substring(0, 8) : encryptionKey.PadRight(8);

				byte[] rgbKey = Encoding.UTF8.GetBytes(encryptionKey);

				var dCsp = new DESCryptoServiceProvider();

				byte[] inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt);

				var ms = new MemoryStream();
				var cs = new CryptoStream(ms, dCsp.CreateEncryptor(rgbKey, rgbIv), CryptoStreamMode.Write);
				cs.Write(inputByteArray, 0, inputByteArray.Length);
				cs.FlushFinalBlock();
				return Convert.ToBase64String(ms.ToArray());
			}
			catch (Exception)
			{
				return string.Empty;
			}
		}

		/// <summary>
		/// Die md 5 string hash.
		/// </summary>
		/// <param name="strString">
		/// The str string.
		/// </param>
		/// <returns>
		/// The <see cref="string"/>.
		/// </returns>
		public static string Md5StringHash(string strString)
		{
			var objMd5 = new MD5CryptoServiceProvider();

			string strHex = "";
			byte[] arrData = Encoding.UTF8.GetBytes(strString);
			byte[] arrHash = objMd5.ComputeHash(arrData);

			for (int i = 0; i <= arrHash.Length - 1; i++)
			{
				string strTemp = arrHash[i].ToString("X");
				if (strTemp.Length == 1)
				{
					strTemp = "0" + strTemp;
				}
				strHex += strTemp;
			}

			return strHex;
		}

		#endregion
	}
}
