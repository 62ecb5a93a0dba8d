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

        internal byte[] Key { get { return m_Key; } }

        public FileEncryption(string key)
        {
            using (SHA256 sha = SHA256.Create())
                m_Key = sha.ComputeHash(Encoding.UTF8.GetBytes(key ?? ""));
        }

        public void EncryptFile(string sourcePath, string targetPath)
        {
            byte[] plain = File.ReadAllBytes(sourcePath);
            using (Aes aes = Aes.Create())
            using (FileStream target = File.Create(targetPath))
            {
                aes.Key = m_Key;
                aes.GenerateIV();
                target.Write(aes.IV, 0, aes.IV.Length);
                using (CryptoStream crypt = new CryptoStream(target, aes.CreateEncryptor(), CryptoStreamMode.Write))
                    crypt.Write(plain, 0, plain.Length);
            }
        }

        /// <summary>
        /// Returns the decrypted text; a file written with another key throws CryptographicException.
        /// </summary>
        public string DecryptFile(string path)
        {
            using (Aes aes = Aes.Create())
            using (FileStream source = File.OpenRead(path))
            {
                byte[] iv = new byte[aes.BlockSize / 8];
                if (source.Read(iv, 0, iv.Length) != iv.Length)
                    throw new CryptographicException("The file is not encrypted.");
                aes.Key = m_Key;
                aes.IV = iv;
                using (CryptoStream crypt = new CryptoStream(source, aes.CreateDecryptor(), CryptoStreamMode.Read))
                using (StreamReader reader = new StreamReader(crypt, Encoding.UTF8))
                    return reader.ReadToEnd();
            }
        }
    }

    /// <summary>
    /// Encrypts a string with AES, the key being the SHA-256 hash of the key text; the result is
    /// the base-64 text of a random IV followed by the cipher text.
    /// </summary>
    public class CustomEncryption
    {
        public static string EncryptString(string text, string key)
        {
            using (Aes aes = Aes.Create())
            {
                aes.Key = new FileEncryption(key).Key;
                aes.GenerateIV();
                byte[] plain = Encoding.UTF8.GetBytes(text);
                byte[] cipher = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length);
                byte[] all = new byte[aes.IV.Length + cipher.Length];
                Buffer.BlockCopy(aes.IV, 0, all, 0, aes.IV.Length);
                Buffer.BlockCopy(cipher, 0, all, aes.IV.Length, cipher.Length);
                return Convert.ToBase64String(all);
            }
        }

        /// <summary>
        /// Text that is not base 64, or was not encrypted with this key, throws FormatException or
        /// CryptographicException.
        /// </summary>
        public static string DecryptString(string text, string key)
        {
            byte[] all = Convert.FromBase64String(text ?? "");
            using (Aes aes = Aes.Create())
            {
                int ivLength = aes.BlockSize / 8;
                if (all.Length <= ivLength) throw new CryptographicException("The text is not encrypted.");
                byte[] iv = new byte[ivLength];
                Buffer.BlockCopy(all, 0, iv, 0, ivLength);
                aes.Key = new FileEncryption(key).Key;
                aes.IV = iv;
                return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(all, ivLength, all.Length - ivLength));
            }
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
