using System.Collections.Generic;

namespace Parts.Tests
{
    /// <summary>Calls a part as the host's command line does: Member=value pairs, then the method and its arguments.</summary>
    static class HostCall
    {
        public static Dictionary<string, object> Run(string name, string method, params string[] args) =>
            Host.Program.Call(name, new Dictionary<string, string>(), method, args);

        public static Dictionary<string, object> Run(string name, IDictionary<string, string> members, string method, params string[] args) =>
            Host.Program.Call(name, members, method, args);
    }
}
