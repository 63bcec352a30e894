/*
 * Wraps a double with implicit conversions to and from the plain type and a two-decimal money
 * format. Text input goes through String, so blank or unparsable text becomes 0.
 */
namespace Veltalix
{
    /// <summary>
    /// 双精度数转换
    /// </summary>
    public class Double
    {
        private readonly double _value;

        public Double(double value)
        {
            _value = value;
        }

        public static Double Source(double value)
        {
            return new Double(value);
        }

        public static Double Source(string value)
        {
            return new Double(String.Source(value).toDouble);
        }

        public static implicit operator Double(double value)
        {
            return new Double(value);
        }

        public static implicit operator double(Double value)
        {
            // A null Double throws here when converted.
            return value._value;
        }

        /// <summary>
        /// 金额文本，两位小数
        /// </summary>
        public string toMoney
        {
            // Rounds before formatting: 3.14159 gives "3.14" and 5 gives "5.00".
            get { return System.Math.Round(_value, 2).ToString("0.00"); }
        }

        public override string ToString()
        {
            return _value.ToString();
        }
    }
}
