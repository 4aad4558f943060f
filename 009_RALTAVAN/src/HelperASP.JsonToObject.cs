using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace RALTAVAN
{
    public partial class HelperASP
    {
        /// <summary>
        /// JSON text to a script array: objects become Scripting.Dictionary, arrays object[];
        /// a single value or object comes back as a one-item array. Integers come back as Int32
        /// (VBScript's Long), or Double when larger; strings stay strings.
        /// </summary>
        public object[] JsonToObject(string json)
        {
            var token = JsonConvert.DeserializeObject<JToken>(json, new JsonSerializerSettings { DateParseHandling = DateParseHandling.None });
            return token is JArray array ? array.Select(ToScript).ToArray() : new[] { ToScript(token) };
        }

        static object ToScript(JToken token)
        {
            switch (token)
            {
                case JArray array:
                    return array.Select(ToScript).ToArray();
                case JObject json:
                    var dic = new Scripting.Dictionary();
                    foreach (var property in json.Properties())
                        dic.Add(property.Name, ToScript(property.Value));
                    return dic;
                case JValue number when number.Type == JTokenType.Integer:
                    return number.Value is long l && l >= int.MinValue && l <= int.MaxValue ? (object)(int)l : (double)number;
                default:
                    return ((JValue)token).Value;
            }
        }
    }
}
