// Stand-in for ASP's COM type library (ASPTypeLibrary): an in-memory Session whose Contents
// holds values by key (any case), enumerates its keys, and is safe to change from many threads.
using System;
using System.Collections;
using System.Collections.Concurrent;

namespace ASPTypeLibrary
{
    public class Session
    {
        public VariantDictionary Contents { get; } = new VariantDictionary();
    }

    public class VariantDictionary : IEnumerable
    {
        readonly ConcurrentDictionary<string, object> items = new ConcurrentDictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public object this[string key]
        {
            get => items.TryGetValue(key, out var value) ? value : null;
            set => items[key] = value;
        }

        public void Remove(string key) => items.TryRemove(key, out _);

        public IEnumerator GetEnumerator() => items.Keys.GetEnumerator();
    }
}
