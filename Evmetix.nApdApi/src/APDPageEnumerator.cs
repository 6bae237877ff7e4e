/*
 * Walks any IAPDContainer by index. MoveNext advances a position that starts at -1 and compares it
 * with Count, and Current fetches the item at that position through GetItem.
 */
using System.Collections;

namespace Evmetix.nApdApi
{
    public class APDPageEnumerator<T,C> : IEnumerator
        where T : IAPDContainer<C>
    {
        private T _apdCollection;
        private int _position = -1;

        public APDPageEnumerator(T collection)
        {
            _apdCollection = collection;
        }

        public bool MoveNext()
        {
            _position++;
            return (_position < _apdCollection.Count);
        }


        public void Reset()
        {
            _position = -1;
        }

        public object Current
        {
            get
            {
                // Every read of Current calls GetItem, so each read builds a new wrapper.
                return _apdCollection.GetItem((uint)_position);
            }
        }
    }
}
