using System.Runtime.InteropServices;

namespace VCK.UDT.Service
{
	// The Windows structures that Module's declarations pass, laid out as Windows lays them out.

	[StructLayout(LayoutKind.Sequential)]
	public unsafe struct sockaddr
	{
		public ushort sa_family;
		public fixed sbyte sa_data[14];
	}

	[StructLayout(LayoutKind.Sequential)]
	public unsafe struct hostent
	{
		public sbyte* h_name;
		public sbyte** h_aliases;
		public short h_addrtype;
		public short h_length;
		public sbyte** h_addr_list;
	}

	[StructLayout(LayoutKind.Sequential)]
	public unsafe struct _RTL_CRITICAL_SECTION
	{
		public void* DebugInfo;
		public int LockCount;
		public int RecursionCount;
		public void* OwningThread;
		public void* LockSemaphore;
		public System.UIntPtr SpinCount;
	}

	/// <summary>
	/// The 64-bit layout: the counts and the vendor pointer come before the two texts.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public unsafe struct WSAData
	{
		public ushort wVersion;
		public ushort wHighVersion;
		public ushort iMaxSockets;
		public ushort iMaxUdpDg;
		public sbyte* lpVendorInfo;
		public fixed sbyte szDescription[257];
		public fixed sbyte szSystemStatus[129];
	}

	[StructLayout(LayoutKind.Sequential)]
	public unsafe struct _SECURITY_ATTRIBUTES
	{
		public uint nLength;
		public void* lpSecurityDescriptor;
		public int bInheritHandle;
	}
}
