using System.Collections.Generic;
using System.Linq;

namespace OBLEVIO.Helpers
{

    public class StringHelpers
    {
        public static string ConcatCampoSQL(string bancoDados, params string[] campos)
        {
            var res = new List<string>();
            foreach (var campo in campos)
            {
                if (!string.IsNullOrWhiteSpace(campo))
                {
                    var temp = campo.Trim();
                    if (bancoDados == "SQLSERVER")
                        if (!temp.Contains("[") && !temp.Contains("."))
                            temp = "[" + temp + "]";
                    if (!res.Contains(temp)) res.Add(temp);
                }
            }
            return string.Join(",", res.ToArray());


        }
    }




}
