using System;
using System.Runtime.CompilerServices;
using System.Security;
using Microsoft.VisualC;
using System.Runtime.InteropServices;
using VCK.UDT.Service;

namespace VCK.UDT.Service
{
	internal partial class Module
	{
		// Methods
		[method: MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		[DllImport("Ws2_32", ExactSpelling=true, CallingConvention=CallingConvention.Winapi), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int recv(uint p0, sbyte* p1, int p2, int p3);
		[DllImport("Ws2_32", ExactSpelling=true, CallingConvention=CallingConvention.Winapi), MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int send(uint p0, sbyte* p1, int p2, int p3);
		[SuppressUnmanagedCodeSecurity, DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern unsafe int connect(uint p0, sockaddr* p1, int p2);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity, DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true)]
		public static extern int closesocket(uint p0);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity, DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true)]
		public static extern unsafe int setsockopt(uint p0, int p1, int p2, sbyte* p3, int p4);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity, MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern uint socket(int p0, int p1, int p2);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity, DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true)]
		public static extern ushort htons(ushort p0);
		[DllImport("Ws2_32", ExactSpelling=true, CallingConvention=CallingConvention.Winapi), SuppressUnmanagedCodeSecurity, MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern unsafe hostent* gethostbyname(sbyte* p0);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity, DllImport("msvcrt", CallingConvention=CallingConvention.Cdecl, ExactSpelling=true)]
		public static extern unsafe sbyte* strncpy(sbyte* p0, sbyte* p1, uint p2);
		[DllImport("ftd2xx", ExactSpelling=true, CallingConvention=CallingConvention.StdCall), SuppressUnmanagedCodeSecurity, MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern unsafe uint FT_Read(void* p0, void* p1, uint p2, uint* p3);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_Write(void* p0, void* p1, uint p2, uint* p3);
		[DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity]
		public static extern unsafe void LeaveCriticalSection(_RTL_CRITICAL_SECTION* p0);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe void EnterCriticalSection(_RTL_CRITICAL_SECTION* p0);
		[SuppressUnmanagedCodeSecurity, DllImport("msvcrt", ExactSpelling=true, CallingConvention=CallingConvention.Cdecl), MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern unsafe int memcmp(void* p0, void* p1, uint p2);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern int WSACleanup();
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int SetEvent(void* p0);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint WaitForSingleObject(void* p0, uint p1);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity, DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true)]
		public static extern void Sleep(uint p0);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity, DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true)]
		public static extern unsafe uint FT_SetUSBParameters(void* p0, uint p1, uint p2);
		[DllImport("ftd2xx", ExactSpelling=true, CallingConvention=CallingConvention.StdCall), SuppressUnmanagedCodeSecurity, MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern unsafe uint FT_SetLatencyTimer(void* p0, byte p1);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), DllImport("ftd2xx", ExactSpelling=true, CallingConvention=CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_SetTimeouts(void* p0, uint p1, uint p2);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint FT_SetDataCharacteristics(void* p0, byte p1, byte p2, byte p3);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity, DllImport("ftd2xx", ExactSpelling=true, CallingConvention=CallingConvention.StdCall)]
		public static extern unsafe uint FT_Close(void* p0);
		[DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), SuppressUnmanagedCodeSecurity, MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern unsafe uint FT_SetBaudRate(void* p0, uint p1);
		[SuppressUnmanagedCodeSecurity, DllImport("ftd2xx", CallingConvention=CallingConvention.StdCall, ExactSpelling=true), MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern unsafe uint FT_Open(int p0, void** p1);
		[DllImport("kernel32", ExactSpelling=true, CallingConvention=CallingConvention.Winapi), MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity]
		public static extern unsafe uint SignalObjectAndWait(void* p0, void* p1, uint p2, int p3);
		[DllImport("Ws2_32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity]
		public static extern uint ntohl(uint p0);
		[MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), DllImport("kernel32", CallingConvention=CallingConvention.Winapi, ExactSpelling=true), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int SetThreadPriority(void* p0, int p1);
		[DllImport("kernel32", ExactSpelling=true, CallingConvention=CallingConvention.Winapi), SuppressUnmanagedCodeSecurity, MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* p0);
		[DllImport("Ws2_32", ExactSpelling=true, CallingConvention=CallingConvention.Winapi), MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), SuppressUnmanagedCodeSecurity]
		public static extern unsafe int WSAStartup(ushort p0, WSAData* p1);
		[SuppressUnmanagedCodeSecurity, MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)), DllImport("kernel32", ExactSpelling=true, CallingConvention=CallingConvention.Winapi)]
		public static extern unsafe void* CreateEventA(_SECURITY_ATTRIBUTES* p0, int p1, int p2, sbyte* p3);
		[DllImport("kernel32", ExactSpelling=true, CallingConvention=CallingConvention.Winapi), SuppressUnmanagedCodeSecurity, MethodImpl((MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged))]
		public static extern unsafe int v(void* p0, uint p1, void* p2);
		public static unsafe void InitFinishEvent()
		{
		    // Auto-reset event, created unsignalled. VCKMotorThread sets it once when the motor
		    // loop ends, so a waiter wakes only after the thread exits.
		    Module.m_FinishEvent = Module.CreateEventA(unchecked((_SECURITY_ATTRIBUTES*) 0), 0, 0, unchecked((sbyte*) 0));
		}

		/// <summary>
		/// Auto-reset and unsignalled. VCKPrgThread waits on it for each program cycle, and each
		/// SetEvent releases exactly one cycle.
		/// </summary>
		public static unsafe void InitPrgStrEvent()
		{
		    Module.m_PrgStrEvent = Module.CreateEventA(unchecked((_SECURITY_ATTRIBUTES*) 0), 0, 0, unchecked((sbyte*) 0));
		}

		/// <summary>
		/// Auto-reset and unsignalled. VCKPrgThread signals it before every wait, which tells the
		/// waiter that the previous cycle, or startup, is done.
		/// </summary>
		public static unsafe void InitPrgEndEvent()
		{
		    Module.m_PrgEndEvent = Module.CreateEventA(unchecked((_SECURITY_ATTRIBUTES*) 0), 0, 0, unchecked((sbyte*) 0));
		}

		/// <summary>
		/// Auto-reset and unsignalled. Each signal lets VCKRppThread run VCKRppMotor once.
		/// </summary>
		public static unsafe void InitRppStrEvent()
		{
		    Module.m_RppStrEvent = Module.CreateEventA(unchecked((_SECURITY_ATTRIBUTES*) 0), 0, 0, unchecked((sbyte*) 0));
		}

		public static unsafe void InitRppEndEvent()
		{
		    // Unlike the other events this one starts signalled (third argument 1), so the first
		    // wait on it returns at once, before any report cycle has run.
		    Module.m_RppEndEvent = Module.CreateEventA(unchecked((_SECURITY_ATTRIBUTES*) 0), 0, 1, unchecked((sbyte*) 0));
		}

		/// <summary>
		/// Copies at most Len bytes of the ANSI form of Scr into Dest. strncpy writes no terminator
		/// when the source has Len or more bytes, so Dest must be terminated by the caller in that
		/// case.
		/// </summary>
		public static unsafe void Stringcpy(sbyte* Dest, string Scr, int Len)
		{
		    // The HGlobal copy is freed right after the copy, so Dest must not keep a pointer into
		    // it.
		    IntPtr ansiScr = Marshal.StringToHGlobalAnsi(Scr);
		    Module.strncpy(Dest, (sbyte*) ansiScr.ToPointer(), (uint) Len);
		    Marshal.FreeHGlobal(ansiScr);
		}

		/// <summary>
		/// Thread body for the motor loop. It calls VCKMotor roughly every 100 ms while m_DoMotor
		/// stays true.
		/// </summary>
		public static unsafe void VCKMotorThread(void* param)
		{
		    // If m_DoMotor is already false at start, VCKMotor never runs, but m_FinishEvent is
		    // still signalled.
		    if (Module.m_DoMotor)
		    {
		        while (true)
		        {
		            Module.VCKMotor();
		            // m_DoMotor is checked both before and after the sleep, so a stop request is
		            // seen within about one sleep interval.
		            if (!Module.m_DoMotor)
		            {
		                break;
		            }
		            Module.Sleep(100);
		            if (!Module.m_DoMotor)
		            {
		                break;
		            }
		        }
		    }
		    // This is reached on every exit path, so a thread waiting for the finish event is not
		    // left blocked.
		    Module.SetEvent(Module.m_FinishEvent);
		}

		/// <summary>
		/// Thread body for program cycles. It atomically signals m_PrgEndEvent and then waits
		/// without limit on m_PrgStrEvent. The order matters: the end signal must be visible before
		/// the thread sleeps, or a caller could miss it and deadlock.
		/// </summary>
		public static unsafe void VCKPrgThread(void* param)
		{
		    // A return of 0 means the start event was signalled. Any other result, such as a
		    // failure or an invalid handle, ends the thread without running a cycle.
		    if (Module.SignalObjectAndWait(Module.m_PrgEndEvent, Module.m_PrgStrEvent, uint.MaxValue, 0) == 0)
		    {
		        while (true)
		        {
		            Module.VCKPrgMotor();
		            // After each cycle the end event is signalled again, so every start is matched
		            // by one end.
		            if (Module.SignalObjectAndWait(Module.m_PrgEndEvent, Module.m_PrgStrEvent, uint.MaxValue, 0) != 0)
		            {
		                break;
		            }
		        }
		    }
		}

		/// <summary>
		/// Thread body for report cycles. It waits without limit for m_RppStrEvent and runs one
		/// VCKRppMotor per signal. Unlike VCKPrgThread, it never signals an end event itself.
		/// </summary>
		public static unsafe void VCKRppThread(void* param)
		{
		    // Any result other than 0, such as a failure, ends the thread.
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
