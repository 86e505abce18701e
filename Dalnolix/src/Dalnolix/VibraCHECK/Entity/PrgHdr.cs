/*
 * Stores one header record of six values, each written by an internal setter and read through a
 * matching get-only property, so code outside the assembly can read the record but not change it.
 */
namespace Dalnolix.VibraCHECK.Entity
{
	/// <summary>
	/// Holds one program header. It is filled only through internal setters, and its string fields
	/// stay null until they are set.
	/// </summary>
	public class PrgHdr
	{
		
		// Methods
		public PrgHdr()
		{
		}

		/// <summary>
		/// Setters store their argument unchecked: null, empty or repeated values are kept as
		/// given, and the last call wins.
		/// </summary>
		internal void SetPrgName(string value)
		{
		    this.m_PrgName = value;
		}

		internal void SetPrgVersion(int value)
		{
		    this.m_PrgVersion = value;
		}

		internal void SetPrgIdioma(string value)
		{
		    this.m_PrgIdioma = value;
		}

		internal void SetPrgDescription(string value)
		{
		    this.m_PrgDescription = value;
		}

		internal void SetHdwName(string value)
		{
		    this.m_HdwName = value;
		}

		internal void SetHdwVersion(int value)
		{
		    this.m_HdwVersion = value;
		}

		// Fields
		private string m_PrgName;
		/// <summary>
		/// The two int fields read 0 until set, so a 0 version cannot be told apart from an
		/// explicit 0.
		/// </summary>
		private int m_PrgVersion;
		private string m_PrgIdioma;
		private string m_PrgDescription;
		private string m_HdwName;
		private int m_HdwVersion;

		// Properties
		public string PrgName
		{
		    get
		    {
		        return this.m_PrgName;
		    }
		}

		public int PrgVersion
		{
		    get
		    {
		        return this.m_PrgVersion;
		    }
		}

		public string PrgIdioma
		{
		    get
		    {
		        return this.m_PrgIdioma;
		    }
		}

		public string PrgDescription
		{
		    get
		    {
		        return this.m_PrgDescription;
		    }
		}

		public string HdwName
		{
		    get
		    {
		        return this.m_HdwName;
		    }
		}

		public int HdwVersion
		{
		    get
		    {
		        return this.m_HdwVersion;
		    }
		}
	}
}
