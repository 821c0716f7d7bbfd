/*
 * Encrypts text with AES and writes the cipher bytes as Base64 so they fit in a text file. Both
 * directions build the algorithm through CreateAes, which derives the same key and IV on every
 * call, so EncryptText output decrypts with DecryptText in any later run. DecryptText answers
 * BadData instead of throwing.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using Microsoft.VisualBasic.CompilerServices;

namespace Telbebex.Common {
	/// <summary>Encrypts the values the program keeps in its App.config file.</summary>
	[StandardModule]
	public static class Crypto {
		/// <summary>What DecryptText answers for text it can't decrypt.</summary>
		public const string BadData = "Bad Data";
		private static readonly byte[] Salt = Encoding.ASCII.GetBytes("Telbebex.Setup.Configuration");

		private static Aes CreateAes() {
			var aes = Aes.Create();
			using (var derive = new Rfc2898DeriveBytes("Warehouse Pro App.config", Salt, 1000)) {
				// The key and IV come from one derivation stream in this order: the first 32 bytes
				// (an AES-256 key), then the next 16. Swapping the two calls changes both.
				aes.Key = derive.GetBytes(32);
				aes.IV = derive.GetBytes(16);
			}
			return aes;
		}

		public static string EncryptText(string text) {
			using (var aes = CreateAes())
			using (var encryptor = aes.CreateEncryptor()) {
				// A null text encrypts as an empty one.
				byte[] plain = Encoding.UTF8.GetBytes(text ?? string.Empty);
				return Convert.ToBase64String(encryptor.TransformFinalBlock(plain, 0, plain.Length));
			}
		}

		public static string DecryptText(string text) {
			try {
				using (var aes = CreateAes())
				using (var decryptor = aes.CreateDecryptor()) {
					byte[] cipher = Convert.FromBase64String(text ?? string.Empty);
					return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipher, 0, cipher.Length));
				}
			} catch (FormatException) {
				return BadData;
			} catch (CryptographicException) {
				return BadData;
			}
		}
	}
}
