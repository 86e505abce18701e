/*
 * A typed, read-only list of PrgHdr items built on ReadOnlyCollectionBase. Code in the same
 * assembly fills it through Add. Other callers can only test membership, find positions and read
 * items by index. The storage is the base class's InnerList, so the indexer casts each element
 * back to PrgHdr.
 */
using System.Collections;
using System;

namespace Dalnolix.VibraCHECK.Entity
{
	public class PrgHdrColeccion : ReadOnlyCollectionBase
	{
		
		// Methods
		public PrgHdrColeccion()
		{
		}

		/// <summary>
		/// Internal, so only this assembly can add items. Returns the zero-based slot the item
		/// landed in, as ArrayList.Add does. No duplicate or null check is made here.
		/// </summary>
		internal int Add(PrgHdr Value)
		{
		    return base.InnerList.Add(Value);
		}

		public bool Contains(PrgHdr Value)
		{
		    // Matches with Object.Equals, which is reference equality unless PrgHdr overrides
		    // Equals.
		    return base.InnerList.Contains(Value);
		}

		public int IndexOf(PrgHdr Value)
		{
		    // Returns -1 when the item is absent.
		    return base.InnerList.IndexOf(Value);
		}

		protected void OnInsert(int Index, object Value)
		{
		    // The test is on the exact type, so an instance of a class derived from PrgHdr is
		    // rejected. A null Value throws NullReferenceException at GetType before the check.
		    if (Value.GetType() != typeof(PrgHdr))
		    {
		        throw new ArgumentException("Value must be of type PrgHdr.", "Value");
		    }
		}

		protected void OnRemove(int Index, object Value)
		{
		    if (Value.GetType() != typeof(PrgHdr))
		    {
		        throw new ArgumentException("Value must be of type PrgHdr.", "Value");
		    }
		}

		protected void OnSet(int Index, object oldValue, object newValue)
		{
		    if (newValue.GetType() != typeof(PrgHdr))
		    {
		        throw new ArgumentException("newValue must be of type PrgHdr.", "newValue");
		    }
		}

		protected void OnValidate(object Value)
		{
		    if (Value.GetType() != typeof(PrgHdr))
		    {
		        throw new ArgumentException("Value must be of type PrgHdr.", "Value");
		    }
		}

		public PrgHdr this[int Index]
		{
		    get
		    {
		        // An Index below 0 or at or past Count throws ArgumentOutOfRangeException from the
		        // inner ArrayList.
		        return (PrgHdr) base.InnerList[Index];
		    }
		}
	}
}
