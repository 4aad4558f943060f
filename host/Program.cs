using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Host
{
    /// <summary>
    /// Example host: does the classic ASP page's part. It creates a component by its ProgId (or a
    /// class by its full type name), sets the named members, calls one method late-bound and
    /// prints the return value and every ref/out value as JSON.
    /// Usage: Host.exe PROGID-or-FULL.TYPE.NAME [Member=value ...] Method [arg ...]
    /// The args fill the method's parameters in order, out parameters left aside. For parameters
    /// of type object: a JSON array becomes a script array (object[]), a JSON object a
    /// Scripting.Dictionary, session:{"key":"value",...} an ASP Session with those keys, and
    /// file:PATH the bytes of that file (file:PATH serves byte[] parameters too). Members and
    /// parameters of other class types take JSON.
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: Host.exe PROGID-or-FULL.TYPE.NAME [Member=value ...] Method [arg ...]");
                return 2;
            }
            int i = 1;
            var members = new Dictionary<string, string>();
            for (; i < args.Length && IsMember(args[i]); i++)
            {
                int eq = args[i].IndexOf('=');
                members[args[i].Substring(0, eq)] = args[i].Substring(eq + 1);
            }
            if (i >= args.Length)
            {
                Console.Error.WriteLine("no method named");
                return 2;
            }
            var result = Call(args[0], members, args[i], args.Skip(i + 1).ToArray());
            foreach (var pair in result)
                Console.WriteLine(pair.Key + " = " + JsonConvert.SerializeObject(Printable(pair.Value)));
            return 0;
        }

        static bool IsMember(string arg)
        {
            int eq = arg.IndexOf('=');
            return eq > 0 && arg.Take(eq).All(c => char.IsLetterOrDigit(c) || c == '_');
        }

        /// <summary>Runs one call as the command line does; the result holds "Return" and each ref/out parameter by name.</summary>
        public static Dictionary<string, object> Call(string name, IDictionary<string, string> members, string method, params string[] args)
        {
            var culture = new CultureInfo("pt-BR");
            CultureInfo.DefaultThreadCurrentCulture = CultureInfo.DefaultThreadCurrentUICulture = culture;
            Thread.CurrentThread.CurrentCulture = Thread.CurrentThread.CurrentUICulture = culture;
            // Fonts for PDFsharp, which reads them through Windows' GDI where the parts ran.
            PdfFonts.FontResolver.Register();

            Type type = FindType(name) ?? throw new ArgumentException("no class with ProgId or name " + name);
            bool isStatic = type.IsAbstract && type.IsSealed;
            // A ServicedComponent is never disposed here: Mono's Dispose throws NotImplementedException.
            object target = isStatic ? null : Activator.CreateInstance(type);
            const BindingFlags flags = BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static | BindingFlags.IgnoreCase;
            foreach (var member in members)
            {
                var property = type.GetProperty(member.Key, flags);
                if (property != null)
                    property.SetValue(target, Convert(member.Value, property.PropertyType));
                else
                {
                    var field = type.GetField(member.Key, flags) ?? throw new ArgumentException("no member " + member.Key);
                    field.SetValue(target, Convert(member.Value, field.FieldType));
                }
            }

            var candidates = type.GetMethods(flags).Where(m => string.Equals(m.Name, method, StringComparison.OrdinalIgnoreCase) && !m.IsGenericMethodDefinition).ToList();
            var chosen = candidates.FirstOrDefault(m => m.GetParameters().Count(p => !IsOut(p)) == args.Length)
                ?? candidates.FirstOrDefault(m => m.GetParameters().Count(p => !IsOut(p)) > args.Length)
                ?? throw new ArgumentException("no method " + method + " taking " + args.Length + " arguments");
            var parameters = chosen.GetParameters();
            var values = new object[parameters.Length];
            int next = 0;
            for (int p = 0; p < parameters.Length; p++)
            {
                Type parameterType = parameters[p].ParameterType.IsByRef ? parameters[p].ParameterType.GetElementType() : parameters[p].ParameterType;
                if (IsOut(parameters[p]))
                    values[p] = Default(parameterType);
                else if (next < args.Length)
                    values[p] = Convert(args[next++], parameterType);
                else
                    values[p] = parameters[p].HasDefaultValue ? parameters[p].DefaultValue : Default(parameterType);
            }

            object returned;
            try
            {
                returned = chosen.Invoke(target, values);
            }
            catch (TargetInvocationException e)
            {
                throw e.InnerException;
            }
            var result = new Dictionary<string, object>();
            if (chosen.ReturnType != typeof(void))
                result["Return"] = returned;
            for (int p = 0; p < parameters.Length; p++)
                if (parameters[p].ParameterType.IsByRef)
                    result[parameters[p].Name] = values[p];
            return result;
        }

        static bool IsOut(ParameterInfo parameter) => parameter.IsOut && !parameter.IsIn;

        static object Default(Type type) => type.IsValueType ? Activator.CreateInstance(type) : null;

        /// <summary>Finds a class by its ProgId, else by its full name, in the assemblies beside the host.</summary>
        public static Type FindType(string name)
        {
            foreach (var file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll").Concat(Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.exe")))
            {
                try { Assembly.LoadFrom(file); } catch { }
            }
            var types = AppDomain.CurrentDomain.GetAssemblies().SelectMany(Types).ToList();
            return types.FirstOrDefault(t => string.Equals(t.GetCustomAttribute<ProgIdAttribute>()?.Value, name, StringComparison.OrdinalIgnoreCase))
                ?? types.FirstOrDefault(t => t.FullName == name);
        }

        static IEnumerable<Type> Types(Assembly assembly)
        {
            try { return assembly.GetTypes(); }
            catch (ReflectionTypeLoadException e) { return e.Types.Where(t => t != null); }
            catch { return Enumerable.Empty<Type>(); }
        }

        static object Convert(string text, Type type)
        {
            if (type == typeof(string)) return text;
            if (text.StartsWith("file:") && (type == typeof(byte[]) || type == typeof(object)))
                return File.ReadAllBytes(text.Substring(5));
            if (type == typeof(object))
            {
                if (text.StartsWith("session:")) return ToSession(JObject.Parse(text.Substring(8)));
                if (text.StartsWith("[") || text.StartsWith("{")) return ToScript(JToken.Parse(text));
                return text;
            }
            var underlying = Nullable.GetUnderlyingType(type);
            if (underlying != null) return text.Length == 0 ? null : Convert(text, underlying);
            if (type.IsEnum) return Enum.Parse(type, text, true);
            if (type.IsPrimitive || type == typeof(decimal) || type == typeof(DateTime))
                return System.Convert.ChangeType(text, type, CultureInfo.CurrentCulture);
            return JsonConvert.DeserializeObject(text, type);
        }

        /// <summary>What an ASP page hands in: arrays as object[], objects as Scripting.Dictionary.</summary>
        static object ToScript(JToken token)
        {
            switch (token)
            {
                case JArray array:
                    return array.Select(ToScript).ToArray();
                case JObject json:
                    object dictionary = Activator.CreateInstance(FindType("Scripting.Dictionary") ?? throw new InvalidOperationException("Scripting.Dictionary is not beside the host"));
                    foreach (var property in json.Properties())
                        dictionary.GetType().GetMethod("Add").Invoke(dictionary, new[] { property.Name, ToScript(property.Value) });
                    return dictionary;
                default:
                    return ((JValue)token).Value;
            }
        }

        static object ToSession(JObject json)
        {
            object session = Activator.CreateInstance(FindType("ASPTypeLibrary.Session") ?? throw new InvalidOperationException("ASPTypeLibrary.Session is not beside the host"));
            object contents = session.GetType().GetProperty("Contents").GetValue(session);
            foreach (var property in json.Properties())
                contents.GetType().GetProperty("Item").SetValue(contents, ToScript(property.Value), new object[] { property.Name });
            return session;
        }

        /// <summary>A session or dictionary prints as its keys and values; what JSON can't hold, as its text.</summary>
        static object Printable(object value)
        {
            if (value == null) return null;
            if (value is object[] array) return array.Select(Printable).ToArray();
            var type = value.GetType();
            if (type.FullName == "ASPTypeLibrary.Session")
                return Printable(type.GetProperty("Contents").GetValue(value));
            if (type.Namespace == "ASPTypeLibrary" || type.Namespace == "Scripting")
                return ((IEnumerable)value).Cast<object>().ToDictionary(k => k.ToString(), k => Printable(type.GetProperty("Item").GetValue(value, new[] { k })));
            try
            {
                return JToken.FromObject(value, JsonSerializer.Create(new JsonSerializerSettings { ReferenceLoopHandling = ReferenceLoopHandling.Ignore }));
            }
            catch (Exception)
            {
                return value.ToString();
            }
        }
    }
}
