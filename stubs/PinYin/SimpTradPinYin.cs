// Stand-in for the pinyin library WELVIREL.Word.SimpTradPinYin, which no package serves. It gives
// the first letter of each Chinese character's pinyin from the GB2312 code ranges of the
// first-level characters (ordered by pinyin) and keeps every other character as it is.
using System.Text;

namespace WELVIREL.Word
{
    public class SimpTradPinYin
    {
        private static readonly Encoding Gb2312 = Encoding.GetEncoding("gb2312");

        // The first GB2312 code (high byte * 256 + low byte) of each initial, and the letters.
        private static readonly int[] Starts = {
            0xB0A1, 0xB0C5, 0xB2C1, 0xB4EE, 0xB6EA, 0xB7A2, 0xB8C1, 0xB9FE, 0xBBF7, 0xBFA6, 0xC0AC, 0xC2E8,
            0xC4C3, 0xC5B6, 0xC5BE, 0xC6DA, 0xC8BB, 0xC8F6, 0xCBFA, 0xCDDA, 0xCEF4, 0xD1B9, 0xD4D1 };
        private const string Letters = "ABCDEFGHJKLMNOPQRSTWXYZ";
        private const int End = 0xD7F9;

        /// <summary>The first letters of the characters' pinyin, such as "ZG" for 中国.</summary>
        public string GetPinYinFirstLetters(string text)
        {
            var result = new StringBuilder();
            foreach (char c in text ?? "")
            {
                byte[] b = Gb2312.GetBytes(c.ToString());
                int code = b.Length == 2 ? b[0] * 256 + b[1] : 0;
                char letter = c;
                if (code >= Starts[0] && code <= End)
                    for (int i = Starts.Length - 1; i >= 0; i--)
                        if (code >= Starts[i]) { letter = Letters[i]; break; }
                result.Append(letter);
            }
            return result.ToString();
        }
    }
}
