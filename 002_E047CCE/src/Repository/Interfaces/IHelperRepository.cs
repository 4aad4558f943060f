/*
 * Contract for looking up system parameter texts keyed by id.
 */
using System.Collections.Generic;

namespace E047CCE.Repository.Interfaces
{
    public interface IHelperRepository
    {
        Dictionary<int, string> BuscaParametros(params int[] ids);
    }
}
