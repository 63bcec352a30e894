/*
 * Escapes a stored string for embedding in SQL text.
 */
namespace Veltalix.Data
{
    public class AccessValue
    {
        private string gValue;
        public AccessValue(string value)
        {
            gValue = value;
        }
        public string Value 
        {
            get 
            {
                return "'" + gValue.Replace("'", "''") + "'";
            }
        }
        public string KeyValue
        {
            get
            {
                // Doubles quotes, then encloses each [ or ] in brackets: a'[b becomes a''[[]b,
                // without outer quotes.
                return System.Text.RegularExpressions.Regex.Replace(gValue.Replace("'", "''"), @"[\[\]]", "[$0]");
            }
        }
    }
}
