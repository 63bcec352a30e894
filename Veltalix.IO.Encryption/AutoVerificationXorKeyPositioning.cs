/*
 * Wraps XorKeyPositioning with a random key that is stored inside the output. Encryption XORs the
 * payload, then appends the key bytes, a checksum byte and a byte that hides the key length, and
 * swaps the result into the ref argument. UnEncryption reads that trailer from the end, checks the
 * checksum, strips the key and trailer, then XORs the payload back.
 */
using System;
using System.Text;

namespace Veltalix.IO.Encryption
{
    /// <summary>
    /// 带有自动校验的XorKeyPositioning加密
    /// </summary>
    public class AutoVerificationXorKeyPositioning
    {
        /// <summary>
        /// 加密
        /// </summary>
        public static void Encryption(ref byte[] bytes)
        {
            Random r = new Random();
            // Next excludes its upper bound, so the key is 5 to 15 characters long, and the 32 hex
            // digits of a GUID always cover the Substring.
            byte key_length = (byte)r.Next(5, 16);
            string key = Guid.NewGuid().ToString().Replace("-", "").Substring(0, key_length);
            byte[] new_bytes = new byte[bytes.Length + key_length + 2];
            // Hex digits are ASCII, so UTF-8 gives one byte per character and key_bytes.Length
            // equals key_length, which the size of new_bytes relies on.
            byte[] key_bytes = Encoding.UTF8.GetBytes(key);
            // The array passed in is XORed in place before the ref is replaced, so any other
            // reference to it sees the ciphertext.
            XorKeyPositioning.Encryption(key_bytes, ref bytes);
            Array.Copy(bytes, 0, new_bytes, 0, bytes.Length);
            Array.Copy(key_bytes, 0, new_bytes, bytes.Length, key_bytes.Length);
            byte sum = 0;
            int all_count = 0;
            for (int i = 0; i < new_bytes.Length - 2; i++)
            {
                all_count += new_bytes[i];
            }
            sum = (byte)(all_count % 256);
            new_bytes[new_bytes.Length - 2] = sum;//校验位
            byte length_sum = (byte)(new_bytes.Length % 256);
            // Example: a 10-byte payload with a 7-byte key gives 19 bytes in total, so the stored
            // byte is 7 ^ 19 = 20, and UnEncryption recovers 20 ^ 19 = 7.
            new_bytes[new_bytes.Length - 1] = (byte)(key_length ^ length_sum);
            bytes = new byte[new_bytes.Length];
            Array.Copy(new_bytes, bytes, new_bytes.Length);
        }
        /// <summary>
        /// 解密
        /// </summary>
        public static void UnEncryption(ref byte[] bytes)
        {
            byte length_sum = (byte)(bytes.Length % 256);
            byte key_length = (byte)(bytes[bytes.Length - 1] ^ length_sum);
            byte sum = bytes[bytes.Length - 2];//校验位
            byte[] key = new byte[key_length];
            Array.Copy(bytes, bytes.Length - key_length - 2, key, 0, key_length);
            int all_count = 0;
            for (int i = 0; i < bytes.Length - 2; i++)
            {
                all_count += bytes[i];
            }
            // The checksum covers the payload and the key, but not the final length byte.
            if ((byte)(all_count % 256) != sum)
            {
                throw new Exception("该序列不是合法的加密后序列");
            }
            byte[] new_bytes = new byte[bytes.Length - key_length - 2];
            Array.Copy(bytes, new_bytes, new_bytes.Length);
            bytes = new byte[new_bytes.Length];
            Array.Copy(new_bytes, bytes, new_bytes.Length);
            XorKeyPositioning.UnEncryption(key, ref bytes);
        }
    }
}
