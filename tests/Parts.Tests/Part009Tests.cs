/*
 * Calls methods of the RaltaVan.Net object and its JWT helper through HostCall.Run. Inputs go in
 * as prefixed arguments such as session: and file:, or as plain text, and the tests inspect the
 * returned values. Some returned values are dictionary objects whose keys and items are read by
 * reflection through Keys and Item. Tokens are built locally by Jwt and carry no signature.
 */
using System;
using System.Collections;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using Xunit;

namespace Parts.Tests
{
    public class Part009Tests
    {
        const string ProgId = "RaltaVan.Net";

        /// <summary>
        /// Sorted so that key comparisons do not depend on the dictionary's enumeration order.
        /// </summary>
        static string[] Keys(object enumerable) => ((IEnumerable)enumerable).Cast<object>().Select(k => k.ToString()).OrderBy(k => k).ToArray();

        /// <summary>
        /// Works on any object that exposes an indexer named Item, passing the key as its single
        /// index argument.
        /// </summary>
        static object Item(object dictionary, object key) => dictionary.GetType().GetProperty("Item").GetValue(dictionary, new[] { key });

        static string TempFile(byte[] bytes)
        {
            // GetTempFileName creates an empty file. The bytes are then written over it, and the
            // returned path is what the file: argument carries.
            var path = Path.GetTempFileName();
            File.WriteAllBytes(path, bytes);
            return path;
        }

        static string Jwt(string payload)
        {
            // Base64url without padding, the encoding JWT segments use.
            string B64(string s) => Convert.ToBase64String(Encoding.UTF8.GetBytes(s)).TrimEnd('=').Replace('+', '-').Replace('/', '_');
            // alg none with an empty third segment gives a token with no signature for a secret to
            // check.
            return B64("{\"alg\":\"none\",\"typ\":\"JWT\"}") + "." + B64(payload) + ".";
        }

        [Fact]
        public void RemoveSessionLike_removes_keys_containing_text_any_case()
        {
            // Sixty Filtro_N keys enlarge the session. All of them must go, along with FILTRO,
            // because the match ignores case.
            var keys = string.Join(",", Enumerable.Range(0, 60).Select(i => $"\"Filtro_{i}\":{i}"));
            var result = HostCall.Run(ProgId, "RemoveSessionLike", "session:{\"UsuarioId\":1,\"FILTRO\":2,\"Nome\":\"a\"," + keys + "}", "filtro");
            var session = result["entrada"];
            // Only keys without "filtro" in any case survive.
            Assert.Equal(new[] { "Nome", "UsuarioId" }, Keys(session.GetType().GetProperty("Contents").GetValue(session)));
        }

        [Fact]
        public void ConvertFromBinaryToBase64_encodes_bytes()
        {
            var result = HostCall.Run(ProgId, "ConvertFromBinaryToBase64", "file:" + TempFile(Encoding.ASCII.GetBytes("hello")));
            Assert.Equal("aGVsbG8=", result["Return"]);
        }

        [Fact]
        public void GzipDecompress_returns_original_bytes()
        {
            var original = Encoding.UTF8.GetBytes("conhecimento de transporte ção");
            var packed = new MemoryStream();
            using (var gzip = new GZipStream(packed, CompressionMode.Compress))
                gzip.Write(original, 0, original.Length);
            var result = HostCall.Run(ProgId, "GzipDecompress", "file:" + TempFile(packed.ToArray()));
            Assert.Equal(original, result["Return"]);
        }

        [Theory]
        [InlineData("{\"a\":1,\"b\":\"x\",\"c\":[1,2]}", "{\"a\":1,\"b\":\"x\",\"c\":[1,2]}")]
        [InlineData("texto", "\"texto\"")]
        public void ConvertToJSON_serializes_dictionary_as_object_else_as_is(string entrada, string expected)
        {
            // A JSON object string round-trips unchanged. Plain text is serialized as a JSON
            // string and so gains quotes.
            Assert.Equal(expected, HostCall.Run(ProgId, "ConvertToJSON", entrada)["Return"]);
        }

        [Fact]
        public void JsonToObject_gives_script_array_with_dictionaries()
        {
            // 3000000000 exceeds Int32 and comes back as a double, while 1 stays an int. The
            // date-like string stays a string. Nested arrays become object[], and objects become
            // Scripting.Dictionary with null values kept.
            var result = (object[])HostCall.Run(ProgId, "JsonToObject", "[1,\"x\",{\"a\":[true],\"b\":null},[3000000000],\"2024-01-13T10:00:00\"]")["Return"];
            Assert.Equal(5, result.Length);
            Assert.Equal(1, result[0]);
            Assert.Equal("x", result[1]);
            Assert.Equal("Scripting.Dictionary", result[2].GetType().FullName);
            Assert.Equal(new[] { "a", "b" }, Keys(result[2]));
            Assert.Equal(new object[] { true }, Item(result[2], "a"));
            Assert.Null(Item(result[2], "b"));
            Assert.Equal(new object[] { 3000000000d }, result[3]);
            Assert.Equal("2024-01-13T10:00:00", result[4]);
        }

        [Theory]
        [InlineData("ReadSelGerToken")]
        [InlineData("ReadAuthToken")]
        public void Read_token_without_secret_is_invalid(string method)
        {
            // Expects a plain Exception whose message starts with the fixed prefix, for both
            // methods.
            var e = Assert.Throws<Exception>(() => HostCall.Run(ProgId, method, Jwt("{\"UserId\":\"7\"}")));
            Assert.StartsWith("Invalid Token - ex: ", e.Message);
        }

        [Fact]
        public void GetPayloadFromJWT_collects_array_claims()
        {
            var token = Jwt("{\"strTabela\":\"CLIENTE\",\"strCampos\":[\"ID\",\"NOME\"],\"sTipo\":[\"A\"],\"UserId\":7}");
            var result = HostCall.Run("RALTAVAN.Helpers.JWTHelpers", "GetPayloadFromJWT", token);
            // Array claims are kept as arrays, while the numeric UserId comes back as a string.
            Assert.Equal("{\"strTabela\":\"CLIENTE\",\"strCampos\":[\"ID\",\"NOME\"],\"sTipo\":[\"A\"],\"UserId\":\"7\"}", result["Return"]);
        }
    }
}
