// Stand-in for VBA.Collection (the VBA runtime's collection): keyed or unkeyed items in order,
// 1-based, which turns into a Visual Basic Collection holding the same items where one is wanted.
using System;
using System.Collections;
using System.Collections.Generic;

namespace VBA
{
    public class Collection : IEnumerable
    {
        private readonly List<object> _items = new List<object>();
        private readonly List<string> _keys = new List<string>();

        public int Count { get { return _items.Count; } }

        public void Add(object Item, object Key = null, object Before = null, object After = null)
        {
            string key = Key == null ? null : Key.ToString();
            if (key != null && _keys.FindIndex(k => string.Equals(k, key, StringComparison.OrdinalIgnoreCase)) >= 0)
                throw new ArgumentException("This key is already associated with an element of this collection");
            int at = _items.Count;
            if (Before != null) at = IndexOf(Before);
            else if (After != null) at = IndexOf(After) + 1;
            _items.Insert(at, Item);
            _keys.Insert(at, key);
        }

        public object this[object Index]
        {
            get { return _items[IndexOf(Index)]; }
        }

        public void Remove(object Index)
        {
            int i = IndexOf(Index);
            _items.RemoveAt(i);
            _keys.RemoveAt(i);
        }

        private int IndexOf(object index)
        {
            string s = index as string;
            int i = s != null
                ? _keys.FindIndex(k => string.Equals(k, s, StringComparison.OrdinalIgnoreCase))
                : Convert.ToInt32(index) - 1;
            if (i < 0 || i >= _items.Count) throw new IndexOutOfRangeException("Invalid procedure call or argument");
            return i;
        }

        public IEnumerator GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        public static implicit operator Microsoft.VisualBasic.Collection(Collection c)
        {
            if (c == null) return null;
            var vb = new Microsoft.VisualBasic.Collection();
            for (int i = 0; i < c._items.Count; i++)
            {
                if (c._keys[i] == null) vb.Add(c._items[i]); else vb.Add(c._items[i], c._keys[i]);
            }
            return vb;
        }
    }
}
