using System.Linq;
using Newtonsoft.Json.Linq;

namespace RALTAVAN
{
    public partial class HelperASP
    {
        /// <summary>
        /// JSON text to a script array: objects become Scripting.Dictionary, arrays object[];
        /// a single value or object comes back as a one-item array.
        /// </summary>
        public object[] JsonToObject(string json)
        {
            var token = JToken.Parse(json);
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
                default:
                    return ((JValue)token).Value;
            }
        }
    }
}
