/*
 * Builds a comma-separated SQL column list that skips blank names and repeated names.
 */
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
                    var campoSql = campo.Trim();
                    // With "SQLSERVER", names that contain no bracket and no dot are bracketed, so
                    // ("nome", " t.id ", "nome") gives "[nome],t.id".
                    if (bancoDados == "SQLSERVER")
                        if (!campoSql.Contains("[") && !campoSql.Contains("."))
                            campoSql = "[" + campoSql + "]";
                    if (!res.Contains(campoSql)) res.Add(campoSql);
                }
            }
            return string.Join(",", res.ToArray());


        }
    }




}
