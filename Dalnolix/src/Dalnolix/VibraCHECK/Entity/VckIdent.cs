/*
 * Holds a device's identity: hardware and firmware names and versions, and a serial number. Only
 * this assembly can write the values, through the internal Set methods; everyone else reads them
 * through get-only properties. Until a setter runs, the names read null and the numbers read 0.
 */
namespace Dalnolix.VibraCHECK.Entity
{
	public class VckIdent
	{
		
		// Methods
		public VckIdent()
		{
		}

		internal void SetHardwareName(string value)
		{
		    this.m_HardwareName = value;
		}

		internal void SetHardwareVersion(int value)
		{
		    // Stored as given, with no range check; versions and the serial number are plain ints.
		    this.m_HardwareVersion = value;
		}

		internal void SetFirmwareName(string value)
		{
		    this.m_FirmwareName = value;
		}

		internal void SetFirmwareVersion(int value)
		{
		    this.m_FirmwareVersion = value;
		}

		internal void SetSerialNumber(int value)
		{
		    // Set methods may be called in any order and more than once; the last call wins.
		    this.m_SerialNumber = value;
		}

		// Fields
		private int m_maxData;
		private string m_HardwareName;
		private int m_HardwareVersion;
		private string m_FirmwareName;
		private int m_FirmwareVersion;
		private int m_SerialNumber;

		// Properties
		public string HardwareName
		{
		    get
		    {
		        return this.m_HardwareName;
		    }
		}

		public int HardwareVersion
		{
		    get
		    {
		        return this.m_HardwareVersion;
		    }
		}

		public string FirmwareName
		{
		    get
		    {
		        return this.m_FirmwareName;
		    }
		}

		public int FirmwareVersion
		{
		    get
		    {
		        return this.m_FirmwareVersion;
		    }
		}

		public int SerialNumber
		{
		    get
		    {
		        return this.m_SerialNumber;
		    }
		}
	}
}
