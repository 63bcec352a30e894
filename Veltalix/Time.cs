/*
 * Wraps a DateTime and renders it in two fixed formats, either date only or date with 24-hour
 * time.
 */
namespace Veltalix
{
    /// <summary>
    /// 时间格式
    /// </summary>
    public class Time
    {
        private readonly System.DateTime _value;

        public Time(System.DateTime value)
        {
            _value = value;
        }

        public static Time Source(System.DateTime value)
        {
            return new Time(value);
        }

        public static Time Now
        {
            // Reads the local clock each time the property is used.
            get { return new Time(System.DateTime.Now); }
        }

        /// <summary>
        /// yyyy-MM-dd
        /// </summary>
        public string toCommonFormatDateString
        {
            get { return _value.ToString("yyyy-MM-dd"); }
        }

        /// <summary>
        /// yyyy-MM-dd HH:mm:ss
        /// </summary>
        public string toCommonFormatString
        {
            // HH is the 24-hour hour, so afternoon times show 13 to 23.
            get { return _value.ToString("yyyy-MM-dd HH:mm:ss"); }
        }
    }
}
