/*
 * Converts a Scripting.Dictionary into a generic Dictionary by enumerating its keys, casting each
 * key to T and its item to T2; a mismatched type throws InvalidCastException.
 */
using System.IO.Compression;
using Scripting;
using System.Collections.Generic;
using System.Linq;
using Microsoft.IdentityModel.Tokens;
using Microsoft.CSharp.RuntimeBinder;
using Newtonsoft.Json;
using RALTAVAN.BusinessEntity;
using System.IdentityModel.Tokens.Jwt;
using RALTAVAN.Helpers;

namespace RALTAVAN.InfraStructure
{
    public static class Extensions
    {
        public static Dictionary<T, T2> ToDictionary<T, T2>(this Scripting.Dictionary dic)
        {
            return dic.Cast<object>().ToDictionary<object, T, T2>(i => (T)i, i => (T2)dic[i]);
        }
    }
}
