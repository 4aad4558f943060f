/*
 * Exposes helpers to classic ASP through a COM-registered serviced component: clearing session
 * entries by substring, converting binary data and dictionaries to Base64 or JSON, unpacking gzip
 * data, and turning signed tokens into entity objects. The token readers hand the work to
 * JWTHelpers, validating first and only then reading the payload, so an invalid token throws
 * before any object is built.
 */
using Microsoft.IdentityModel.Tokens;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.EnterpriseServices;
using System.IO;
using System.IO.Compression;
using System.Runtime.InteropServices;
using ASPTypeLibrary;
using Scripting;
using RALTAVAN.InfraStructure;
using Newtonsoft.Json;
using System.Linq;
using System.Threading.Tasks;
using System.IdentityModel.Tokens.Jwt;
using RALTAVAN.BusinessEntity;
using RALTAVAN.Helpers;

namespace RALTAVAN
{
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [ProgId("RaltaVan.Net")]
    [JustInTimeActivation()]
    [ObjectPooling(Enabled = false)]
    [Transaction(TransactionOption.NotSupported)]
    [EventTrackingEnabled(true)]
    public partial class HelperASP : ServicedComponent, IHelperASP
    {

        public void RemoveSessionLike(ref object entrada, string texto)
        {
            try
            {
                if (entrada != null)
                {
                    
                    ASPTypeLibrary.Session session = (ASPTypeLibrary.Session)entrada;
                    // Keys are copied into an array first so entries can be removed without
                    // changing the collection being enumerated.
                    string[] sessionKeys = session.Contents.Cast<string>().ToArray();

                    // Removals run one at a time: the session's collection is not safe for
                    // concurrent changes.
                    Parallel.ForEach(
                    sessionKeys, 
                    new ParallelOptions { MaxDegreeOfParallelism = 1 },
                    delegate (string sessionName) {
                        // Case-insensitive substring match: with texto "cart", keys "CartId" and
                        // "shopcart" are both removed.
                        if (sessionName.IndexOf(texto, StringComparison.InvariantCultureIgnoreCase) > -1)
                        {
                            try
                            {
                                session.Contents.Remove(sessionName);
                            }
                            catch(Exception e)
                            {

                            }
                        }
                    });
                }
            }
            catch (Exception e) {

            }
        }

        public string ConvertFromBinaryToBase64(object byteArray)
        {
            return Convert.ToBase64String((byte[])byteArray);
        }
        public string ConvertToJSON(object entrada) 
        {
            object result;
            try
            {
                // A null entrada casts to null and is serialized as it is; a non-dictionary object
                // throws here and falls back to being serialized unchanged.
                Dictionary dic = (Dictionary)entrada;
                result = dic == null ? entrada : dic.ToDictionary<string, object>();
            }
            catch (Exception e)
            {
                result = entrada;
            }
            return JsonConvert.SerializeObject(result);
        }
        public byte[] GzipDecompress(byte[] data)
        {
            using (var outputStream = new MemoryStream())
            using (var inputStream = new MemoryStream(data))
            {
                // The gzip stream is disposed before ToArray so every decompressed byte has been
                // written to the output.
                using (var gZipStream = new GZipStream(inputStream, CompressionMode.Decompress))
                    gZipStream.CopyTo(outputStream);
                return outputStream.ToArray();
            }
        }

        public object ReadSelGerToken(string source, string environment)
        {
            var helper  = new JWTHelpers();

            // Throws on a bad signature or an expired lifetime, which stops the payload from being
            // read.
            helper.ValidateToken<SelGerEntity>(source, environment);

            // The payload is flattened to JSON claims and mapped onto the entity; it is returned
            // as object so COM callers receive it late-bound.
            return JsonConvert.DeserializeObject<SelGerEntity>(helper.GetPayloadFromJWT(source));
         }

        public object ReadAuthToken(string source, string environment)
        {
            var helper = new JWTHelpers();

            helper.ValidateToken<AuthEntity>(source,environment);

            return JsonConvert.DeserializeObject<AuthEntity>(helper.GetPayloadFromJWT(source));
        }
    }
}
