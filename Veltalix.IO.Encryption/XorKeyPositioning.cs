/*
 * XORs each byte in place with three masks: the key's byte sum mod 256, the key byte that cycles
 * with position, and the position mod 256. XOR undoes itself, so UnEncryption reruns Encryption
 * with the same key.
 */
using System.Text;

namespace Veltalix.IO.Encryption
{
    /// <summary>
    /// 按字节加密方式-密钥定位
    /// </summary>
    public class XorKeyPositioning
    {
        /// <summary>
        /// 加密
        /// </summary>
        public static void Encryption(string key, ref byte[] bytes)
        {
            byte[] key_bytes = Encoding.UTF8.GetBytes(key);
            Encryption(key_bytes, ref bytes);
        }
        /// <summary>
        /// 加密
        /// </summary>
        public static void Encryption(byte[] key, ref byte[] bytes)
        {
            byte sum = 0;
            int all_count = 0;
            for (int i = 0; i < key.Length; i++)
            {
                all_count += key[i];
            }
            sum = (byte)(all_count % 256);
            for (int i = 0; i < bytes.Length; i++)
            {
                // An empty key makes this modulo throw DivideByZeroException whenever bytes is
                // non-empty. Example: i = 300 with a 7-byte key gives key_index 6 and index_byte
                // 44.
                int key_index = i % key.Length;
                byte index_byte = (byte)(i % 256);
                bytes[i] = (byte)(bytes[i] ^ sum ^ key[key_index] ^ index_byte);
            }
        }
        /// <summary>
        /// 解密
        /// </summary>
        public static void UnEncryption(byte[] key, ref byte[] bytes)
        {
            Encryption(key, ref bytes);
        }
    }
}
