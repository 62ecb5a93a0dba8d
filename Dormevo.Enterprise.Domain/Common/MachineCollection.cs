using System;
using System.Collections;

namespace Dormevo.Enterprise.Domain.Common
{
/// <summary>
/// Strongly typed collection of <see cref="Machine"/>.
/// </summary>
/// <remarks>Machine</remarks>
    public class MachineCollection : CollectionBase
    {
        /// <summary>
        /// Add, RemoveAt, Remove and Clear are internal. Outside this assembly, items can only be
        /// replaced or reordered.
        /// </summary>
        internal MachineCollection()
        {
        }

        /// <include file='Common.XML' path='doc/members/member[@name="AttributeCollection_Indexer"]/*' />
        /// <value> 
        ///		<para>The <see cref="Machine"/> at the given index in the collection.</para>
        /// </value>
        public Machine this[int index] 
        {
            get { return (Machine)List[index]; }
            set { List[index] = value; }
        }

        public Machine this[string key]
        {
            get
            {
                // The match ignores case and the first match in list order wins. No match throws
                // rather than returning null.
                key = key.ToLower();
                foreach( Machine item in this )
                {
                    if( item.Name.ToLower().Equals( key ) )
                        return item;
                }
                throw new Exception( "Object not found!" );
            }

        }
        #region Public methods
        /// <include file='Common.XML' path='doc/members/member[@name="AttributeCollection_Add"]/*' />
        /// <returns>An integer index into the collection of the added item. 
        /// You should discard this index value if you do not require it.</returns>
        internal int Add( Machine element )
        {
            return List.Add(element);
        }

        /// <summary>
        /// Moves an existing element, and newIndex counts positions after the removal. For example,
        /// moving A to 2 in [A,B,C] gives [B,C,A]. Returns false when the element is absent.
        /// </summary>
        public bool SetIndex( Machine element, int newIndex )
        {
            int idx = IndexOf( element );
            if( idx == -1 )
                return false;
            RemoveAt( idx );
            List.Insert( newIndex, element );
            return true;
        }
        #region RemoveAt, Remove and Clear
        /// <summary>
        /// Removes a <see cref="Machine"/> from the collection at
        /// the specified index.
        /// </summary>
        /// <param name="index">Index of the item to be removed.</param>
        /// <remarks>If <c>index</c> is greater than <c>Count - 1</c> an exception is thrown by a call to <c>List.RemoveAt</c>
        /// because such an element cannot exist.</remarks>
        internal bool RemoveAt(int index)
        {
            List.RemoveAt(index);
            return true;
        }

        /// <include file='Common.XML' path='doc/members/member[@name="Attribute_Remove"]/*' />
        /// <remarks>If <c>value</c> is not found in the collection, an exception is thrown by a call to <c>List.Remove</c>.</remarks>
        internal bool Remove(Machine value)
        {
            List.Remove(value);
            return true;
        }

        /// <summary>
        /// Removes all elements from the collection 
        /// </summary>
        internal void Clear()
        {
            base.Clear();
        }
        #endregion RemoveAt, Remove and Clear

        #region IndexOf and Contains
        public int IndexOf(Machine value)
        {
            return List.IndexOf(value);
        }

        /// <summary>
        /// Unlike the string indexer and Contains(string), this comparison is case-sensitive.
        /// </summary>
        public int IndexOf(string key)
        {
            int i = -1;
            foreach (Machine item in this)
            {
                i++;
                if (item.Name.Equals(key))
                    return i;
            }
            return -1;
        }
		/// <summary>
		/// Determines if the collection contains the given machine object
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		public bool Contains(Machine value)
		{
			// Machine does not override Equals, so this finds the same instance only, not another
			// one with the same name.
			return List.Contains(value);
		}

		/// <summary>
		/// Determines if the collection contains a machine object
		/// with <i>name</i> matching <i>Machine.Name</i>
		/// </summary>
		/// <param name="key">Name of the machine</param>
		/// <returns></returns>
		public bool Contains(string key)
		{
			foreach( Machine item in this )
			{
				if( item.Name.ToLower().Equals(key.ToLower()) )
					return true;
			}
			return false;
		}
        /// <summary>
        /// Checks only that index is in range. For example, with Count 3 it accepts 0 through 2.
        /// </summary>
        public bool Contains(int index)
        {
            return (0 <= index && index < Count);
        }
        #endregion
        #endregion
        /// <summary>
        /// foreach binds to this public method, so loop variables are typed as Machine.
        /// </summary>
        public MachineEnumerator GetEnumerator()
        {
            return new MachineCollection.MachineEnumerator(this);
        }

        // Type-specific enumeration class, used by MachineCollection.GetEnumerator.
        public class MachineEnumerator : IEnumerator
        {
            private IEnumerator baseEnumerator;
            private IEnumerable temp;

            public MachineEnumerator( MachineCollection mappings )
            {
                this.temp = mappings;
                // Going through IEnumerable reaches the CollectionBase enumerator rather than
                // MachineCollection.GetEnumerator, so no further MachineEnumerator is created.
                this.baseEnumerator = temp.GetEnumerator();
            }
            public Machine Current
            {
                get
                {
                    return (Machine)(this.baseEnumerator.Current);
                }
            }
            object IEnumerator.Current
            {
                get
                {
                    return baseEnumerator.Current;
                }
            }
            public bool MoveNext()
            {
                return this.baseEnumerator.MoveNext();
            }

            bool IEnumerator.MoveNext()
            {
                return this.baseEnumerator.MoveNext();
            }

            public void Reset()
            {
                this.baseEnumerator.Reset();
            }
            void IEnumerator.Reset()
            {
                this.baseEnumerator.Reset();
            }
        }
    }
}
