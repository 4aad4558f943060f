/*
 * Reads system parameter rows by id and returns them as a dictionary from id to parameter text.
 */
using System.Collections.Generic;
using System.Linq;
using Dapper;

namespace OBLEVIO.Data.Repository
{
    public class HelperDAO : RepositoryBase
    {
        public HelperDAO(string connectionString)
        {
            _connectionString = connectionString;
        }

        public Dictionary<int, string> Parametros(params int[] ids)
        {
            using (var conection = Connection)
            {
               // Ids with no matching row are absent from the dictionary, and a repeated id in the
               // result set makes ToDictionary throw.
               return conection.Query(
                @"
                    Select Tab_Parametro_Sistema_Id, Parametro
                    From   Tab_Parametro_Sistema
                    Where  Tab_Parametro_Sistema_Id In ?Ids?", new { ids }).
                   ToDictionary(row => (int)row.Tab_Parametro_Sistema_Id,
                                row => (string)row.Parametro);
                
            }

        }



    }
}
