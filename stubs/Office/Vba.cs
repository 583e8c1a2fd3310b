// Stand-in for VBA.Collection (the VBA runtime's collection): items in the order added, which
// turns into a Visual Basic Collection holding the same items where one is wanted.
using System.Collections;
using System.Collections.Generic;

namespace VBA
{
    public class Collection : IEnumerable
    {
        private readonly List<object> _items = new List<object>();

        public int Count { get { return _items.Count; } }

        public void Add(object Item)
        {
            _items.Add(Item);
        }

        public IEnumerator GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        public static implicit operator Microsoft.VisualBasic.Collection(Collection c)
        {
            if (c == null) return null;
            var vb = new Microsoft.VisualBasic.Collection();
            foreach (object item in c._items) vb.Add(item);
            return vb;
        }
    }
}
