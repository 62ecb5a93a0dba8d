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

    public class StringFormat
    {
        public static bool Compare(string a, string b, bool ignoreCase)
        {
            return string.Compare(a, b, ignoreCase) == 0;
        }
    }
}
