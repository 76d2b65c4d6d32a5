/*
 * Wraps CollectionBase's untyped list so that items are added and indexed as the type parameter
 * item, with a cast on each read.
 */
using System.Collections;

namespace Notepad
{
    public class DocumentCollection<item> : CollectionBase
    {
        public DocumentCollection() { }
        // Type-safe item.
        public item this[int index]
        {
            get { return (item)List[index]; }
            set { List[index] = value; }
        }

        // Type-safe Add.
        public int Add(item value)
        {
            return (List.Add(value));
        }
    }
}
