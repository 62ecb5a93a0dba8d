// Stand-in for the maker's Dormevo.Utility.Encryption, which cannot be had: a working replacement
// holding only the members this project calls.
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Dormevo.Utility.Encryption
{
    /// <summary>
    /// Encrypts a file with AES; the key is the SHA-256 hash of the key text and a random IV
    /// leads the encrypted file.
    /// </summary>
    public class FileEncryption
    {
        private readonly byte[] m_Key;

        public FileEncryption(string key)
        {
            using (SHA256 sha = SHA256.Create())
                m_Key = sha.ComputeHash(Encoding.UTF8.GetBytes(key ?? ""));
        }

        public void EncryptFile(string sourcePath, string targetPath)
        {
            File.WriteAllBytes(targetPath, Encrypt(File.ReadAllBytes(sourcePath)));
        }

        /// <summary>
        /// Returns the decrypted text (without a byte order mark); a file written with another key
        /// throws CryptographicException.
        /// </summary>
        public string DecryptFile(string path)
        {
            using (StreamReader reader = new StreamReader(new MemoryStream(Decrypt(File.ReadAllBytes(path))), Encoding.UTF8))
                return reader.ReadToEnd();
        }

        /// <summary>A random IV followed by the cipher text.</summary>
        internal byte[] Encrypt(byte[] plain)
        {
            using (Aes aes = Aes.Create())
            {
                aes.Key = m_Key;
                aes.GenerateIV();
                byte[] cipher = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length);
                byte[] all = new byte[aes.IV.Length + cipher.Length];
                Buffer.BlockCopy(aes.IV, 0, all, 0, aes.IV.Length);
                Buffer.BlockCopy(cipher, 0, all, aes.IV.Length, cipher.Length);
                return all;
            }
        }

        internal byte[] Decrypt(byte[] all)
        {
            using (Aes aes = Aes.Create())
            {
                int ivLength = aes.BlockSize / 8;
                if (all.Length <= ivLength) throw new CryptographicException("The data is not encrypted.");
                byte[] iv = new byte[ivLength];
                Buffer.BlockCopy(all, 0, iv, 0, ivLength);
                aes.Key = m_Key;
                aes.IV = iv;
                return aes.CreateDecryptor().TransformFinalBlock(all, ivLength, all.Length - ivLength);
            }
        }
    }

    /// <summary>
    /// Encrypts a string as FileEncryption does a file; the result is base-64 text.
    /// </summary>
    public class CustomEncryption
    {
        public static string EncryptString(string text, string key)
        {
            return Convert.ToBase64String(new FileEncryption(key).Encrypt(Encoding.UTF8.GetBytes(text)));
        }

        /// <summary>
        /// Text that is not base 64, or was not encrypted with this key, throws FormatException or
        /// CryptographicException.
        /// </summary>
        public static string DecryptString(string text, string key)
        {
            return Encoding.UTF8.GetString(new FileEncryption(key).Decrypt(Convert.FromBase64String(text ?? "")));
        }
    }

    public class StringFormat
    {
        public static bool Compare(string a, string b, bool ignoreCase)
        {
            return string.Compare(a, b, ignoreCase) == 0;
        }
    }
}
