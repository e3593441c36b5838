/*
 * Read-only list that always holds exactly one item, fixed at construction and exposed only
 * through explicit implementations of the generic and non-generic collection and list interfaces,
 * so its members are reachable only through an interface reference. Count is 1 everywhere and
 * index 0 is the only valid index. Equality checks use EqualityComparer<T0>.Default, and every
 * member that would change the contents throws NotSupportedException. Each enumeration gets its
 * own enumerator, so separate passes never share a position.
 */
using System;
using System.Collections;
using System.Collections.Generic;

internal sealed class SingleItemList<T0> : IEnumerable, ICollection, IList, IEnumerable<T0>, IReadOnlyCollection<T0>, IReadOnlyList<T0>, ICollection<T0>, IList<T0>
    {
        /// <summary>
        /// Stored exactly as given, null included; nothing checks it.
        /// </summary>
        private readonly T0 item;

        public SingleItemList(T0 value) /// <summary>Initializes a new single-element collection with the specified value.</summary>
                          
        {
            this.item = value;
        }

        IEnumerator IEnumerable.GetEnumerator()
            /// <summary>Returns an enumerator that iterates through the collection.</summary>
        {
            return new SingleItemEnumerator(item);
        }

        int ICollection.Count => 1;
        bool ICollection.IsSynchronized => false;
        object ICollection.SyncRoot => this;

        void ICollection.CopyTo(Array array, int index)
        {
            // Writes the item with Array.SetValue, which throws when the index is outside the
            // array or the array's element type cannot hold the item.
            array.SetValue(item, index);
        }

        
        object IList.this[int index]
        {
            get
            {
                // Any index other than 0, negative ones included, throws IndexOutOfRangeException;
                // the setter always throws NotSupportedException.
                if (index != 0)
                    throw new global::System.IndexOutOfRangeException();

                return item;
            }
            set => throw new NotSupportedException();
        }

        bool global::System.Collections.IList.IsFixedSize => true;
        
        
        

        int global::System.Collections.IList.Add(object value)
        {
            throw new NotSupportedException();
        }

        bool global::System.Collections.IList.Contains(object value)
        {
            // The argument is cast to T0 first, so an object of another type throws
            // InvalidCastException instead of returning false.
            return global::System.Collections.Generic.EqualityComparer<T0>.Default.Equals(this.item, ((T0) (value)));
        }

        

        int global::System.Collections.IList.IndexOf(object value)
        {
            // Returns 0 on a match and -1 otherwise, after the same cast as Contains.
            if ( !global::System.Collections.Generic.EqualityComparer<T0>.Default.Equals(this.item, ((T0)(value))))
                return -1;
            return 0;
        } 

        void global::System.Collections.IList.Insert(int index, object value)
        {
            throw new NotSupportedException();
        }

        void global::System.Collections.IList.Remove(object value)
        {
            throw new NotSupportedException();
        }

        void global::System.Collections.IList.RemoveAt(int index)
        {
            throw new NotSupportedException();
        } 

        bool global::System.Collections.IList.IsReadOnly => true;

        void global::System.Collections.IList.Clear()
        {
            throw new NotSupportedException();
        }

    
        

        IEnumerator<T0> IEnumerable<T0>.GetEnumerator()
        {
            return new SingleItemEnumerator(item);
        }

        int IReadOnlyCollection<T0>.Count => 1;

        T0 IReadOnlyList<T0>.this[int index]
        {
            get
            {
                if (index != 0)
                    throw new global::System.IndexOutOfRangeException();

                return item;
            }
        }

            

        int global::System.Collections.Generic.ICollection<T0>.Count => 1;
        
        bool global::System.Collections.Generic.ICollection<T0>.IsReadOnly => true;

        void global::System.Collections.Generic.ICollection<T0>.Add(T0 value)
        {
            throw new NotSupportedException();
        }

        void global::System.Collections.Generic.ICollection<T0>.Clear()
        {
            throw new NotSupportedException();
        }

        bool global::System.Collections.Generic.ICollection<T0>.Contains(T0 value)
        {
            return global::System.Collections.Generic.EqualityComparer<T0>.Default.Equals(this.item, value);
        }

        void global::System.Collections.Generic.ICollection<T0>.CopyTo(T0[] array, int index)
        {
            // Only one slot is written, and an index past the end of the array throws
            // IndexOutOfRangeException from the array access.
            array[index] = item;
        }

        bool global::System.Collections.Generic.ICollection<T0>.Remove(T0 value)
        {
            throw new NotSupportedException();
        } 

        T0 IList<T0>.this[int index]
        {
            get
            {
                if (index != 0)
                    throw new global::System.IndexOutOfRangeException();

                return item;
            }
            set => throw new NotSupportedException();
        }

        

        int global::System.Collections.Generic.IList<T0>.IndexOf(T0 value)
        {
            if ( !global::System.Collections.Generic.EqualityComparer<T0>.Default.Equals(this.item, value))
                return -1;
            return 0;
        }

        void global::System.Collections.Generic.IList<T0>.Insert(int index, T0 value)
        {
            throw new NotSupportedException();
        }

        void global::System.Collections.Generic.IList<T0>.RemoveAt(int index)
        {
            throw new NotSupportedException();
        }


        /// <summary>
        /// The moved flag is the only state: false before the first MoveNext, true after it.
        /// </summary>
        private sealed class SingleItemEnumerator : IEnumerator<T0>
        {
            private readonly T0 item;
            private bool moved;
            public SingleItemEnumerator(T0 value)
            {
                item = value;
            }

                /// <summary>
                /// Current returns the item at any position, even before MoveNext or after the end.
                /// </summary>
                object IEnumerator.Current => item;
                
                bool IEnumerator.MoveNext()
                {
                    // The assignment evaluates to true, so the first call reports one item and
                    // every later call reports the end.
                    if (!moved) return moved = true;
                    return false;
                }

                /// <summary>
                /// Clearing the flag lets the single item be produced again on the next pass.
                /// </summary>
                void IEnumerator.Reset() => moved = false;
                
                T0 IEnumerator<T0>.Current => item;
                /// <summary>
                /// The enumerator holds nothing that needs releasing.
                /// </summary>
                void IDisposable.Dispose() { }
            
        }
    }
