/*
 * A typed, read-only list of VckLic items on ReadOnlyCollectionBase. Only this assembly can add
 * licenses, through the internal Add. Outside code can check membership, look up positions and
 * read licenses by index. Items sit untyped in the base InnerList, and the indexer casts them back
 * to VckLic on each read.
 */
using System;
using System.Collections;

namespace Dalnolix.VibraCHECK.Entity
{
    public class VckLicColeccion : ReadOnlyCollectionBase
    {
        // Methods
        public VckLicColeccion()
        {
        }

        internal int Add(VckLic Value)
        {
            // Appends to the end and returns the new item's zero-based index. For example, the
            // third license added returns 2. Adding the same instance twice stores it twice.
            return base.InnerList.Add(Value);
        }

        public bool Contains(VckLic Value)
        {
            // Uses Object.Equals. With no override on VckLic, only the same instance matches, not
            // an equal-valued copy.
            return base.InnerList.Contains(Value);
        }

        public int IndexOf(VckLic Value)
        {
            // Returns the first matching position, or -1 when the license is not in the list.
            return base.InnerList.IndexOf(Value);
        }

        protected void OnInsert(int Index, object Value)
        {
            // Compares exact types, so a subclass of VckLic fails the test. A null Value throws
            // NullReferenceException at GetType.
            if (Value.GetType() != typeof(VckLic))
            {
                throw new ArgumentException("Value must be of type VckLic.", "Value");
            }
        }

        protected void OnRemove(int Index, object Value)
        {
            if (Value.GetType() != typeof(VckLic))
            {
                throw new ArgumentException("Value must be of type VckLic.", "Value");
            }
        }

        protected void OnSet(int Index, object oldValue, object newValue)
        {
            if (newValue.GetType() != typeof(VckLic))
            {
                throw new ArgumentException("newValue must be of type VckLic.", "newValue");
            }
        }

        protected void OnValidate(object Value)
        {
            if (Value.GetType() != typeof(VckLic))
            {
                throw new ArgumentException("Value must be of type VckLic.", "Value");
            }
        }

        public VckLic this[int Index]
        {
            get
            {
                // Throws ArgumentOutOfRangeException for an Index outside 0 to Count-1.
                return (VckLic) base.InnerList[Index];
            }
        }
    }
}
