/*
 * Declares native entry points from Winsock, the C runtime, kernel32 and the ftd2xx USB library.
 * Alongside them sit the event setup and thread bodies that run a motor loop, a program loop and
 * an update loop. The Init*Event methods must run before the threads start, because each thread
 * waits on or signals those handles. The program thread and the update thread each park until
 * their start event is set, run one pass, then wait again. The motor thread polls m_DoMotor and
 * sets m_FinishEvent when it stops.
 */
using System;
using System.Security;
using System.Runtime.InteropServices;

namespace VCK.UDT.Service
{
	internal partial class Module
	{
		/// <summary>
		/// ExactSpelling stops the marshaller from trying A or W suffixed names, so each declared
		/// name must match an export exactly; hence CreateEventA below.
		/// SuppressUnmanagedCodeSecurity skips the per-call stack walk for unmanaged-code
		/// permission.
		/// </summary>
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int recv(uint s, sbyte* buf, int len, int flags);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int send(uint s, sbyte* buf, int len, int flags);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int connect(uint s, sockaddr* name, int namelen);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern int closesocket(uint s);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int setsockopt(uint s, int level, int optname, sbyte* optval, int optlen);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern uint socket(int af, int type, int protocol);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern ushort htons(ushort hostshort);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe hostent* gethostbyname(sbyte* name);
		[DllImport("msvcrt", CallingConvention=CallingConvention.Cdecl, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe sbyte* strncpy(sbyte* dest, sbyte* src, uint count);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_Read(void* ftHandle, void* lpBuffer, uint dwBytesToRead, uint* lpdwBytesReturned);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_Write(void* ftHandle, void* lpBuffer, uint dwBytesToWrite, uint* lpdwBytesWritten);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe void LeaveCriticalSection(_RTL_CRITICAL_SECTION* lpCriticalSection);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe void EnterCriticalSection(_RTL_CRITICAL_SECTION* lpCriticalSection);
		[DllImport("msvcrt", CallingConvention=CallingConvention.Cdecl, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int memcmp(void* buf1, void* buf2, uint count);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern int WSACleanup();
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int SetEvent(void* hEvent);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint WaitForSingleObject(void* hHandle, uint dwMilliseconds);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern void Sleep(uint dwMilliseconds);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_SetUSBParameters(void* ftHandle, uint dwInTransferSize, uint dwOutTransferSize);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_SetLatencyTimer(void* ftHandle, byte ucTimer);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_SetTimeouts(void* ftHandle, uint dwReadTimeout, uint dwWriteTimeout);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_SetDataCharacteristics(void* ftHandle, byte uWordLength, byte uStopBits, byte uParity);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_Close(void* ftHandle);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_SetBaudRate(void* ftHandle, uint dwBaudRate);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_Open(int iDevice, void** pHandle);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint SignalObjectAndWait(void* hObjectToSignal, void* hObjectToWaitOn, uint dwMilliseconds, int bAlertable);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern uint ntohl(uint netlong);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int SetThreadPriority(void* hThread, int nPriority);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* lpCriticalSection);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int WSAStartup(ushort wVersionRequested, WSAData* lpWSAData);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe void* CreateEventA(_SECURITY_ATTRIBUTES* lpEventAttributes, int bManualReset, int bInitialState, sbyte* lpName);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int v(void* p0, uint p1, void* p2);
		public static unsafe void InitFinishEvent()
		{
		    // The null and zero arguments give default security, auto-reset, initially not
		    // signalled, and no name. So each SetEvent releases exactly one wait and then the
		    // event clears itself.
		    Module.m_FinishEvent = Module.CreateEventA(null, 0, 0, null);
		}

		public static unsafe void InitPrgStrEvent()
		{
		    Module.m_PrgStrEvent = Module.CreateEventA(null, 0, 0, null);
		}

		public static unsafe void InitPrgEndEvent()
		{
		    Module.m_PrgEndEvent = Module.CreateEventA(null, 0, 0, null);
		}

		public static unsafe void InitRppStrEvent()
		{
		    Module.m_RppStrEvent = Module.CreateEventA(null, 0, 0, null);
		}

		public static unsafe void InitRppEndEvent()
		{
		    // Unlike the other events this one starts signalled (third argument 1), so the first
		    // wait on it returns at once, before any request has run.
		    Module.m_RppEndEvent = Module.CreateEventA(null, 0, 1, null);
		}

		/// <summary>
		/// Copies at most Len bytes of the ANSI form of Src into Dest. strncpy writes no terminator
		/// when the source has Len or more bytes, so Dest must be terminated by the caller in that
		/// case.
		/// </summary>
		public static unsafe void Stringcpy(sbyte* Dest, string Src, int Len)
		{
		    // The string is copied into an unmanaged ANSI buffer because strncpy needs native
		    // bytes. The buffer is freed right after the copy, since Dest by then holds its own
		    // copy. Sources shorter than Len leave Dest zero-padded up to Len.
		    IntPtr ansiSrc = Marshal.StringToHGlobalAnsi(Src);
		    Module.strncpy(Dest, (sbyte*) ansiSrc.ToPointer(), (uint) Len);
		    Marshal.FreeHGlobal(ansiSrc);
		}

		public static unsafe void VCKMotorThread(void* param)
		{
		    // Checking the flag before the first pass means a cleared m_DoMotor skips VCKMotor
		    // entirely and goes straight to SetEvent.
		    if (Module.m_DoMotor)
		    {
		        while (true)
		        {
		            Module.VCKMotor();
		            if (!Module.m_DoMotor)
		            {
		                break;
		            }
		            Module.Sleep(100);
		            // The flag is checked after the sleep too. If m_DoMotor is cleared during the
		            // 100 ms sleep, the loop ends without another VCKMotor pass, so a stop takes
		            // effect within about one sleep plus one pass.
		            if (!Module.m_DoMotor)
		            {
		                break;
		            }
		        }
		    }
		    // Reached on every exit path, so a thread waiting on m_FinishEvent learns the motor
		    // loop has ended.
		    Module.SetEvent(Module.m_FinishEvent);
		}

		public static unsafe void VCKPrgThread(void* param)
		{
		    // The first call signals m_PrgEndEvent before any pass has run, announcing the thread
		    // is idle. It then waits with no timeout for m_PrgStrEvent. A non-zero result, such as
		    // WAIT_FAILED, ends the thread without running VCKPrgMotor.
		    if (Module.SignalObjectAndWait(Module.m_PrgEndEvent, Module.m_PrgStrEvent, uint.MaxValue, 0) == 0)
		    {
		        while (true)
		        {
		            Module.VCKPrgMotor();
		            // After each pass, m_PrgEndEvent is set and the wait for the next start begins
		            // as one step. A start signalled right after the end is therefore caught by
		            // this wait. bAlertable 0 keeps queued APCs from waking it.
		            if (Module.SignalObjectAndWait(Module.m_PrgEndEvent, Module.m_PrgStrEvent, uint.MaxValue, 0) != 0)
		            {
		                break;
		            }
		        }
		    }
		}

		/// <summary>
		/// Thread body for the update-centre requests. It waits without limit for m_RppStrEvent and
		/// runs one VCKRppMotor per signal. Unlike VCKPrgThread, it never signals an end event
		/// itself.
		/// </summary>
		public static unsafe void VCKRppThread(void* param)
		{
		    // Only a 0 result, meaning m_RppStrEvent was set, starts a pass. Because the event is
		    // auto-reset, each SetEvent yields one VCKRppMotor run.
		    if (Module.WaitForSingleObject(Module.m_RppStrEvent, uint.MaxValue) == 0)
		    {
		        while (true)
		        {
		            Module.VCKRppMotor();
		            if (Module.WaitForSingleObject(Module.m_RppStrEvent, uint.MaxValue) != 0)
		            {
		                break;
		            }
		        }
		    }
		}

	}
}
