/*
 * Holds a 64-bit integer, usually parsed from hex text, and reads it back as an ARGB Color, a
 * truncated int or uppercase hex.
 */
namespace Veltalix
{
    /// <summary>
    /// 整数转换
    /// </summary>
    public class Integer
    {
        private readonly long _value;

        public Integer(long value)
        {
            _value = value;
        }

        /// <summary>
        /// 从十六进制文本，如 FF3399CC (ARGB)
        /// </summary>
        public static Integer SourceFromHex(string hex)
        {
            // Surrounding spaces are trimmed, and other non-hex text throws FormatException.
            // FF3399CC parses to 4281571788.
            return new Integer(System.Convert.ToInt64(hex.Trim(), 16));
        }

        public static implicit operator Integer(int value)
        {
            return new Integer(value);
        }

        public System.Drawing.Color toColor
        {
            // Going through uint to int keeps the low 32 bits, so 4281571788 becomes the colour
            // with alpha FF, red 33, green 99 and blue CC.
            get { return System.Drawing.Color.FromArgb(unchecked((int)(uint)_value)); }
        }

        public int toInteger
        {
            // Only the low 32 bits are kept.
            get { return unchecked((int)_value); }
        }

        public string toHex
        {
            // There is no padding: 255 gives "FF".
            get { return _value.ToString("X"); }
        }
    }
}
