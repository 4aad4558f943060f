/*
 * Dual COM interface through which ASP scripts reach HelperASP, callable both late-bound and
 * through the vtable.
 */
using System;
using System.Runtime.InteropServices;

namespace RALTAVAN
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IHelperASP : IDisposable
    {
        [MTAThread]
        void RemoveSessionLike(ref Object entrada, string texto);

        string ConvertFromBinaryToBase64(Object byteArray);

        byte[] GzipDecompress(byte[] data);

        string ConvertToJSON(Object entrada);

        Object ReadSelGerToken(string source, string environment);

        Object ReadAuthToken(string source, string environment);

        /// <summary>
        /// The returned array is marshaled as a VARIANT, the form script callers can read.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        Object[] JsonToObject(string json);
    }
}
