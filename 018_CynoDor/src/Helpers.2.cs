using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Linq;

namespace CynoDor
{
    /// <summary>
    /// Wraps a delegate for APIs that expect an IComparer, such as List.Sort.
    /// </summary>
    public class Comparer<T> : System.Collections.Generic.IComparer<T>
    {
        private readonly Func<T, T, int> _comparer;

        public Comparer(Func<T, T, int> comparer)
        {
            // Fails at construction rather than at the first comparison.
            if (comparer == null)
            {
                throw new ArgumentNullException("comparer");
            }
            _comparer = comparer;
        }

        public int Compare(T x, T y)
        {
            return _comparer(x, y);
        }
    }

    public class KeyEqualityComparer<T> : System.Collections.Generic.IEqualityComparer<T>
    {
        private readonly Func<T, T, bool> _comparer;
        private readonly Func<T, object> _keyExtractor;
        public KeyEqualityComparer(Func<T, object> keyExtractor) : this(keyExtractor, null)
        {
        }

        /// <summary>
        /// With only a comparer, GetHashCode falls back to the lowercased ToString text.
        /// </summary>
        public KeyEqualityComparer(Func<T, T, bool> comparer) : this(null, comparer)
        {
        }

        public KeyEqualityComparer(Func<T, object> keyExtractor, Func<T, T, bool> comparer)
        {
            _keyExtractor = keyExtractor;
            _comparer = comparer;
        }

        public bool Equals(T x, T y)
        {
            // An explicit comparer takes precedence over the key.
            if (_comparer != null)
            {
                return _comparer(x, y);
            }
            else
            {
                var xVal = _keyExtractor(x);
                // Sequences of reference types are compared item by item; value-type arrays such
                // as int[] are not IEnumerable<object> and use Equals.
                if (xVal is System.Collections.Generic.IEnumerable<object>)
                {
                    return ((System.Collections.Generic.IEnumerable<object>)xVal).SequenceEqual((System.Collections.Generic.IEnumerable<object>)_keyExtractor(y));
                }
                else
                {
                    return xVal.Equals(_keyExtractor(y));
                }
            }
        }

        public int GetHashCode(T obj)
        {
            if (_keyExtractor == null)
            {
                return obj.ToString().ToLower().GetHashCode();
            }
            else
            {
                var objVal = _keyExtractor(obj);

                if (objVal is System.Collections.Generic.IEnumerable<object>)
                {
                    return Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(((System.Collections.Generic.IEnumerable<object>)objVal).Aggregate((x, y) => x.GetHashCode() ^ y.GetHashCode()));
                }
                else
                {
                    return objVal.GetHashCode();
                }
            }
        }
    }
}
