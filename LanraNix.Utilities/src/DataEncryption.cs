/*
 * Encrypts text to Base64 and back with AES. Both directions get their cipher from CreateAes,
 * which derives the same 32-byte key each time from the fixed passphrase and salt, so text
 * encrypted in one run decrypts in another. Encrypt puts a fresh IV in front of the cipher text,
 * and Decrypt takes it back off before decrypting the rest.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace LanraNix.Utilities
{
    /// <summary>
    /// Encrypts the taxpayer numbers that the program keeps in its SQLite database (AES, a random IV
    /// stored in front of the cipher text, Base64 text).
    /// </summary>
    public static class DataEncryption
    {
        private static readonly byte[] Salt = Encoding.ASCII.GetBytes("LanraNix.TaxSoftware.Tin");
        private const string Passphrase = "LanraNix TaxSoftware data key";

        private static Aes CreateAes()
        {
            var aes = Aes.Create();
            // PBKDF2 with 10000 iterations; 32 bytes gives a 256-bit AES key.
            using (var kdf = new Rfc2898DeriveBytes(Passphrase, Salt, 10000))
            {
                aes.Key = kdf.GetBytes(32);
            }
            return aes;
        }

        public static string Encrypt(string plainText)
        {
            if (string.IsNullOrEmpty(plainText)) return string.Empty;
            using (var aes = CreateAes())
            {
                // A random IV per call makes equal inputs encrypt to different text, so Decrypt
                // can only work because the IV is written first.
                aes.GenerateIV();
                using (var ms = new MemoryStream())
                {
                    ms.Write(aes.IV, 0, aes.IV.Length);
                    using (var cs = new CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write))
                    {
                        var bytes = Encoding.UTF8.GetBytes(plainText);
                        cs.Write(bytes, 0, bytes.Length);
                    }
                    // ToArray comes after the CryptoStream is disposed, which writes its last
                    // padded block.
                    return Convert.ToBase64String(ms.ToArray());
                }
            }
        }

        public static string Decrypt(string cipherText)
        {
            if (string.IsNullOrEmpty(cipherText)) return string.Empty;
            var data = Convert.FromBase64String(cipherText);
            using (var aes = CreateAes())
            {
                // BlockSize is in bits, so AES's 128 gives the 16 bytes Encrypt wrote in front.
                var iv = new byte[aes.BlockSize / 8];
                Array.Copy(data, iv, iv.Length);
                aes.IV = iv;
                using (var ms = new MemoryStream(data, iv.Length, data.Length - iv.Length))
                using (var cs = new CryptoStream(ms, aes.CreateDecryptor(), CryptoStreamMode.Read))
                using (var reader = new StreamReader(cs, Encoding.UTF8))
                {
                    return reader.ReadToEnd();
                }
            }
        }
    }
}
