namespace Veltalix.IO.Encryption
{
    /// <summary>
    /// 奇偶互换
    /// </summary>
    public class ParitySwap
    {
        /// <summary>
        /// 在原字节面前操作
        /// </summary>
        public static void Encryption(ref byte[] bytes)
        {
            for (int i = 0; i < bytes.Length; i++)
            {
                bytes[i] += (byte)(bytes[i] % 2 == 0 ? 1 : -1);
            }
        }
        /// <summary>
        /// same as Encryption
        /// </summary>
        public static void UnEncryption(ref byte[] bytes)
        {
            Encryption(ref bytes);
        }
    }
}
