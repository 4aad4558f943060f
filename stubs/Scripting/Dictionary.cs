// Stand-in for the Windows Scripting Runtime's COM Dictionary (Scripting.Dictionary): in memory,
// keys in the order added, enumerates its keys, item by key, Add.
using System.Collections;
using System.Collections.Specialized;

namespace Scripting
{
    public class Dictionary : IEnumerable
    {
        readonly OrderedDictionary items = new OrderedDictionary();

        public object this[object key]
        {
            get => items[key];
            set => items[key] = value;
        }

        public void Add(object key, object item) => items.Add(key, item);

        public IEnumerator GetEnumerator() => items.Keys.GetEnumerator();
    }
}
