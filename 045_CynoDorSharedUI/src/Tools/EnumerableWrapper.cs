/*
 * Exposes a non-generic sequence as IEnumerable<T> by keeping a reference to it and casting each
 * element to T lazily while it is enumerated.
 */
using System.Collections;
using System.Collections.Generic;

namespace CynoDor.SharedUI.Tools
{
    /// <summary>
    /// a wrapper that implements IEnumerable of T
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class EnumerableWrapper<T> : IEnumerable<T>
    {
        public EnumerableWrapper(IEnumerable source)
        {
            WrappedList = source;
        }

        private IEnumerable WrappedList { get; set; }
        public IEnumerator<T> GetEnumerator()
        {
            // Casts happen per item, so an element of the wrong type throws only when iteration
            // reaches it.
            foreach (var item in WrappedList)
                yield return (T)item;
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return WrappedList.GetEnumerator();
        }
    }
}
