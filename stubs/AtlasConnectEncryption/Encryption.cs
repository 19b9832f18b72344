// Stand-in for the maker's AtlasConnectEncryption library, which is not in the repository:
// config value and file encryption and hashing with System.Security.Cryptography.
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace AtlasConnectEncryption
{
    public static class Encryption
    {
        private static readonly byte[] Key = Derive("AtlasConnect.Config.Key");
        private static readonly byte[] MacKey = Derive("AtlasConnect.Config.Mac");
        private static readonly byte[] FileMagic = Encoding.ASCII.GetBytes("ACENC1");
        private const int MacLength = 16;

        private static byte[] Derive(string purpose)
        {
            using (var sha = SHA256.Create())
                return sha.ComputeHash(Encoding.UTF8.GetBytes(purpose));
        }

        private static byte[] Mac(byte[] data, int count)
        {
            using (var hmac = new HMACSHA256(MacKey))
                return hmac.ComputeHash(data, 0, count).Take(MacLength).ToArray();
        }

        /// <summary>Deterministic: the same text always gives the same cipher text, so values can be compared encrypted.</summary>
        public static string Encrypt(string plainText)
        {
            byte[] cipher;
            using (var aes = Aes.Create())
            using (var encryptor = aes.CreateEncryptor(Key, new byte[16]))
            {
                byte[] plain = Encoding.UTF8.GetBytes(plainText ?? string.Empty);
                cipher = encryptor.TransformFinalBlock(plain, 0, plain.Length);
            }
            return Convert.ToBase64String(cipher.Concat(Mac(cipher, cipher.Length)).ToArray());
        }

        /// <summary>Throws CryptographicException on any text that Encrypt did not produce.</summary>
        public static string Decrypt(string cipherText)
        {
            byte[] data;
            try
            {
                data = Convert.FromBase64String(cipherText ?? string.Empty);
            }
            catch (FormatException ex)
            {
                throw new CryptographicException("The value is not encrypted.", ex);
            }
            int length = data.Length - MacLength;
            if (length <= 0 || !Mac(data, length).SequenceEqual(data.Skip(length)))
                throw new CryptographicException("The value is not encrypted.");
            using (var aes = Aes.Create())
            using (var decryptor = aes.CreateDecryptor(Key, new byte[16]))
                return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, length));
        }

        public static string ComputeHash(string text)
        {
            return ComputeHash(Encoding.UTF8.GetBytes(text ?? string.Empty));
        }

        public static string ComputeHash(byte[] data)
        {
            using (var sha = SHA256.Create())
                return Convert.ToBase64String(sha.ComputeHash(data));
        }

        public static string ComputeHash(Stream stream)
        {
            using (var sha = SHA256.Create())
                return Convert.ToBase64String(sha.ComputeHash(stream));
        }

        private static SymmetricAlgorithm CreateAlgorithm(byte level)
        {
            SymmetricAlgorithm algorithm = level == 1 ? (SymmetricAlgorithm)TripleDES.Create() : Aes.Create();
            algorithm.Key = Key.Take(algorithm.Key.Length).ToArray();
            return algorithm;
        }

        /// <summary>Level "3DES" or "AES" (anything else is taken as AES). The file is: magic, level, IV, cipher text, MAC.</summary>
        public static void EncryptFile(string inputFile, string outputFile, string level)
        {
            byte levelByte = string.Equals(level, "3DES", StringComparison.OrdinalIgnoreCase) ? (byte)1 : (byte)2;
            using (var algorithm = CreateAlgorithm(levelByte))
            using (var encryptor = algorithm.CreateEncryptor())
            {
                byte[] plain = File.ReadAllBytes(inputFile);
                byte[] body = FileMagic.Concat(new[] { levelByte }).Concat(algorithm.IV)
                    .Concat(encryptor.TransformFinalBlock(plain, 0, plain.Length)).ToArray();
                File.WriteAllBytes(outputFile, body.Concat(Mac(body, body.Length)).ToArray());
            }
        }

        /// <summary>Throws CryptographicException on a file that EncryptFile did not write.</summary>
        public static void DecryptFile(string inputFile, string outputFile)
        {
            byte[] data = File.ReadAllBytes(inputFile);
            int length = data.Length - MacLength;
            if (length <= FileMagic.Length + 1 || !data.Take(FileMagic.Length).SequenceEqual(FileMagic) || !Mac(data, length).SequenceEqual(data.Skip(length)))
                throw new CryptographicException("The file is not encrypted.");
            using (var algorithm = CreateAlgorithm(data[FileMagic.Length]))
            {
                int ivStart = FileMagic.Length + 1, ivLength = algorithm.BlockSize / 8;
                algorithm.IV = data.Skip(ivStart).Take(ivLength).ToArray();
                using (var decryptor = algorithm.CreateDecryptor())
                    File.WriteAllBytes(outputFile, decryptor.TransformFinalBlock(data, ivStart + ivLength, length - ivStart - ivLength));
            }
        }
    }
}
