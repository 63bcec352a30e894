/*
 * Wraps text, storing null as "", and converts it to numbers, where blank or unparsable text gives
 * 0.
 */
namespace Veltalix
{
    /// <summary>
    /// 字符串转换
    /// </summary>
    public class String
    {
        private readonly string _value;

        public String(string value)
        {
            _value = value ?? "";
        }

        public static String Source(string value)
        {
            return new String(value);
        }

        public static implicit operator String(string value)
        {
            return new String(value);
        }

        /// <summary>
        /// 转为双精度数，空或非数字为0
        /// </summary>
        public double toDouble
        {
            get
            {
                double d;
                // Parsing trims first and uses the current culture, so " 1.5 " reads as 1.5 where
                // '.' is the decimal separator.
                return double.TryParse(_value.Trim(), out d) ? d : 0;
            }
        }

        public long toLong
        {
            // Math.Round sends halves to the even neighbour: 2.5 gives 2 and 3.5 gives 4.
            get { return (long)System.Math.Round(toDouble); }
        }

        public int toInteger
        {
            get { return (int)System.Math.Round(toDouble); }
        }

        public override string ToString()
        {
            return _value;
        }
    }
}
