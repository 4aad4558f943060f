/*
 * Calls HelperRepository.BuscaParametros with the given ids and turns any exception into a null
 * result, so callers must handle null.
 */
using System;
using System.Collections.Generic;
using E047CCE.Repository;

namespace E047CCE.Helpers
{
    public class Database
    {
        public static Dictionary<int, string> ParametroHelper(params int[] ids)
        {
            try
            {
                return new HelperRepository().BuscaParametros(ids);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
