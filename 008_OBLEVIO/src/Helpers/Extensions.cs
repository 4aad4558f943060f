/*
 * Extension helpers. They remove a set of punctuation characters from text, parse ints leniently
 * so that 0 comes back instead of an exception, convert jagged arrays to rectangular ones and look
 * up dictionary values with a fallback default.
 */
using System.Text.RegularExpressions;
using System.Collections.Generic;


namespace OBLEVIO.Helpers
{
    public  static class Extensions
    {
        public static string RetiraCaspeta(this string texto)
        {
            // Removes every ' < > ( ) ; % & + and double quote character, so "a'b(c)" becomes
            // "abc".
            return Regex.Replace(texto, @"['<>();%&+""]", "");
        }

        public static int ToInt(this string texto)
        {
            try
            {
                if (string.IsNullOrWhiteSpace(texto))
                    return 0;
                // A failed parse leaves res at 0, so "12a" gives 0.
                int.TryParse(texto, out int res);
                return res;
            }
            catch (System.Exception)
            {
                return 0;
            }

        }
       
        public static int ToInt(this object texto)
        {
            try
            {
                if (texto == null)
                    return 0;
                // Goes through ToString, so a double 12.7 becomes "12.7", fails to parse and gives
                // 0.
                int.TryParse(texto.ToString(), out int res);
                return res;
            }
            catch (System.Exception)
            {
                return 0;
            }

        }



        /// <summary>
        /// The sequence is lazy: items are converted only as they are enumerated.
        /// </summary>
        public static IEnumerable<int> ToInt(this string[] arrayString)
        {
            foreach (var item in arrayString)
            
                yield return item.ToInt();
            
        }


        public static object[,] ImperativeConvert(this object[][] source)
        {
            // Row width comes from the first row, so every row must be at least that long and any
            // extra elements are dropped. Non-null values are stored as strings.
            var target =
                new object[source.Length, source[0].Length];

            for (var i = 0; i < source.Length; ++i)
                for (var j = 0; j < source[0].Length; ++j)
                    target[i, j] = source[i][j] == null ? null : source[i][j].ToString();

            return target;
        }


        public static TValue GetValueOrDefault<TKey, TValue>(
            this IDictionary<TKey, TValue> dictionary,
            TKey key)
        {
            TValue value;
            // A missing key gives default(TValue), such as null or 0.
            return dictionary.TryGetValue(key, out value) ? value : default(TValue);
        }
    }
}
