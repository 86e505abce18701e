/*
 * Gives static access to a native layer called Module: Init starts Windows Sockets and three
 * background threads, and static properties return the connection state, identity, licence and
 * firmware lists and battery values. Each request first does a zero-timeout wait on its end event
 * and returns false if the event is not signalled. Otherwise it writes its arguments into shared
 * Module fields and signals a start event. Licence and firmware requests share one start/end event
 * pair and pick the operation by a function code from 1 to 5, while firmware loading has its own
 * pair and a cancel flag. Outcomes come back through nine static events whose Raise methods hold
 * the type lock while handlers run. Requests depend on the events that Init sets up, so Init comes
 * first.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;
using Dalnolix.VibraCHECK.Entity;
using VCK.UDT.Service;

namespace Dalnolix.VibraCHECK.Service
{
    public class VCKService
    {
        /// <summary>
        /// Returned by the Ident property; nothing in this class assigns it.
        /// </summary>
        internal static VckIdent m_Ident;

        /// <summary>
        /// Set to null by ReadLicencias when a read is accepted, so Licencias returns null from
        /// then until another list is stored here. SetLicencia looks licences up in this list.
        /// </summary>
        internal static VckLicColeccion m_Licencias;

        /// <summary>
        /// Set to null by ReadFirmwares when a read is accepted. ReadFirmware looks up the entry it
        /// is given in this list, so the list must come from a finished ReadFirmwares.
        /// </summary>
        internal static PrgHdrColeccion m_Firmwares;

        /// <summary>
        /// The handler fields are static, so creating any instance drops every subscriber of all
        /// nine events, including ones added through another instance or before it.
        /// </summary>
        public VCKService()
        {
            m_OnConnected = null;
            m_OnDisconnected = null;
            m_OnProgramProgress = null;
            m_OnProgramEnd = null;
            m_OnReadLicenciasEnd = null;
            m_OnSetLicenciasEnd = null;
            m_OnReadFirmwaresEnd = null;
            m_OnReadFirmwareEnd = null;
            m_OnSetFirmwareEnd = null;
        }

        public static bool Conectado
        {
            get
            {
                // Reads the shared Module flag directly, with no lock, so the value can change
                // between two reads.
                return Module.m_Conectado;
            }
        }

        public static VckIdent Ident
        {
            get
            {
                return VCKService.m_Ident;
            }
        }

        public static VckLicColeccion Licencias
        {
            get
            {
                return VCKService.m_Licencias;
            }
        }

        public static PrgHdrColeccion Firmwares
        {
            get
            {
                return VCKService.m_Firmwares;
            }
        }

        /// <summary>
        /// The last battery charge (%) and voltage (mV) that the device reported; both 0 when it
        /// reported no battery data.
        /// </summary>
        public static int BatCarga
        {
            get
            {
                return Module.m_BatCarga;
            }
        }

        public static int BatTension
        {
            get
            {
                return Module.m_BatTension;
            }
        }

        /// <summary>
        /// Starts Windows Sockets, the events and the three worker threads. A worker left from an
        /// earlier Init is stopped first and the device it opened is closed, so OnConnected is
        /// raised again for this one.
        /// </summary>
        public static unsafe void Init()
        {
            WSAData wsaData;
            // 0x0202 asks Winsock for version 2.2. The result is not checked, so Init goes on even
            // if the call fails.
            Module.WSAStartup(0x0202, &wsaData);
            // A null pointer means this is the first Init. The critical section is allocated in
            // unmanaged memory and initialized only then, and later calls to Init reuse it.
            if (Module.m_Seccion == null)
            {
                Module.m_Seccion = (_RTL_CRITICAL_SECTION*) Marshal.AllocHGlobal(sizeof(_RTL_CRITICAL_SECTION)).ToPointer();
                Module.InitializeCriticalSection(Module.m_Seccion);
            }
            else
            {
                Module.m_DoMotor = false;
                // uint.MaxValue is the Win32 INFINITE timeout, so Init blocks with no limit until
                // m_FinishEvent is signalled.
                Module.WaitForSingleObject(Module.m_FinishEvent, uint.MaxValue);
                Module.VckCerrar();
            }
            // The events are set up and m_DoMotor is set to true before any thread starts. A new
            // thread therefore never sees the flag still false from the shutdown above.
            Module.InitFinishEvent();
            Module.InitPrgStrEvent();
            Module.InitPrgEndEvent();
            Module.InitRppStrEvent();
            Module.InitRppEndEvent();
            Module.m_DoMotor = true;
            // Background threads do not keep the process alive after the last foreground thread
            // ends. Each lambda passes null as the thread argument.
            new Thread(() => Module.VCKMotorThread(null)) { IsBackground = true }.Start();
            new Thread(() => Module.VCKPrgThread(null)) { IsBackground = true }.Start();
            new Thread(() => Module.VCKRppThread(null)) { IsBackground = true }.Start();
        }

        /// <summary>
        /// Tells the device to restart; it drops off, and the worker raises OnDisconnected.
        /// </summary>
        public static bool Reset()
        {
            return Module.VckReset();
        }

        public static void End()
        {
            // Clearing the flag only asks the workers to stop. Unlike a repeated Init, End does
            // not wait on m_FinishEvent, so WSACleanup can run while a worker is still inside a
            // socket call.
            Module.m_DoMotor = false;
            Module.WSACleanup();
        }

        public static unsafe bool FirmwareLoadInit()
        {
            // WaitForSingleObject returns 0 (WAIT_OBJECT_0) only when the event is signalled. Any
            // other result, such as a timeout or a failure, means the start is refused and nothing
            // is changed.
            if (Module.WaitForSingleObject(Module.m_PrgEndEvent, 0) != 0)
            {
                return false;
            }
            // The cancel flag is cleared before the start event is signalled, so a cancel left
            // over from an earlier load cannot stop this one.
            Module.m_PrgCancel = false;
            Module.SetEvent(Module.m_PrgStrEvent);
            return true;
        }

        public static void FirmwareLoadCancel()
        {
            // Only sets the shared flag and returns at once; the load ends when the programming
            // thread next checks the flag.
            Module.m_PrgCancel = true;
        }

        public static unsafe bool ReadLicencias()
        {
            if (Module.WaitForSingleObject(Module.m_RppEndEvent, 0) != 0)
            {
                return false;
            }
            // The previous list is dropped before the request is queued, so a caller reading
            // Licencias while the read runs gets null instead of stale data.
            VCKService.m_Licencias = null;
            // The RPP thread shares one start event for five operations and tells them apart by
            // this code: 1 here, then 2, 3, 4 and 5 in the methods below. The code has to be
            // written before SetEvent.
            Module.m_RppFunction = 1;
            Module.SetEvent(Module.m_RppStrEvent);
            return true;
        }

        public static unsafe bool SetLicencia(VckLic Value)
        {
            if (Module.WaitForSingleObject(Module.m_RppEndEvent, 0) != 0)
            {
                return false;
            }
            // The licence is passed to the worker by its position in the last list read; a
            // licence not in that list, or no list read, gives an index of -1, which the end
            // event reports as an error.
            Module.m_LicenciaIndex = VCKService.m_Licencias == null ? -1 : VCKService.m_Licencias.IndexOf(Value);
            Module.m_RppFunction = 2;
            Module.SetEvent(Module.m_RppStrEvent);
            return true;
        }

        public static unsafe bool ReadFirmwares()
        {
            if (Module.WaitForSingleObject(Module.m_RppEndEvent, 0) != 0)
            {
                return false;
            }
            // As with licences, the old list is cleared first. A ReadFirmware issued before this
            // read finishes finds no list and passes -1.
            VCKService.m_Firmwares = null;
            Module.m_RppFunction = 3;
            Module.SetEvent(Module.m_RppStrEvent);
            return true;
        }

        public static unsafe bool ReadFirmware(PrgHdr Value)
        {
            if (Module.WaitForSingleObject(Module.m_RppEndEvent, 0) != 0)
            {
                return false;
            }
            // The firmware is chosen by its position in the list from the last ReadFirmwares; an
            // entry not in that list, or no list read, gives an index of -1.
            Module.m_FirmwareIndex = VCKService.m_Firmwares == null ? -1 : VCKService.m_Firmwares.IndexOf(Value);
            Module.m_RppFunction = 4;
            Module.SetEvent(Module.m_RppStrEvent);
            return true;
        }

        public static unsafe bool SetFirmware()
        {
            if (Module.WaitForSingleObject(Module.m_RppEndEvent, 0) != 0)
            {
                return false;
            }
            // Code 5 carries no argument of its own; only the function code is written before the
            // start event.
            Module.m_RppFunction = 5;
            Module.SetEvent(Module.m_RppStrEvent);
            return true;
        }

        public static event __Delegate_OnConnected OnConnected
        {
            // MethodImplOptions.Synchronized on a static accessor locks on the VCKService type.
            // Adding and removing handlers is therefore serialized with each other and with the
            // raise_ methods, which take the same lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_OnConnected = (__Delegate_OnConnected)Delegate.Combine(m_OnConnected, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_OnConnected = (__Delegate_OnConnected)Delegate.Remove(m_OnConnected, value);
            }
        }

        public static event __Delegate_OnDisconnected OnDisconnected
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_OnDisconnected = (__Delegate_OnDisconnected)Delegate.Combine(m_OnDisconnected, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_OnDisconnected = (__Delegate_OnDisconnected)Delegate.Remove(m_OnDisconnected, value);
            }
        }

        public static event __Delegate_OnProgramProgress OnProgramProgress
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_OnProgramProgress = (__Delegate_OnProgramProgress)Delegate.Combine(m_OnProgramProgress, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_OnProgramProgress = (__Delegate_OnProgramProgress)Delegate.Remove(m_OnProgramProgress, value);
            }
        }

        public static event __Delegate_OnProgramEnd OnProgramEnd
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_OnProgramEnd = (__Delegate_OnProgramEnd)Delegate.Combine(m_OnProgramEnd, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_OnProgramEnd = (__Delegate_OnProgramEnd)Delegate.Remove(m_OnProgramEnd, value);
            }
        }

        public static event __Delegate_OnReadLicenciasEnd OnReadLicenciasEnd
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_OnReadLicenciasEnd = (__Delegate_OnReadLicenciasEnd)Delegate.Combine(m_OnReadLicenciasEnd, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_OnReadLicenciasEnd = (__Delegate_OnReadLicenciasEnd)Delegate.Remove(m_OnReadLicenciasEnd, value);
            }
        }

        public static event __Delegate_OnSetLicenciasEnd OnSetLicenciasEnd
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_OnSetLicenciasEnd = (__Delegate_OnSetLicenciasEnd)Delegate.Combine(m_OnSetLicenciasEnd, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_OnSetLicenciasEnd = (__Delegate_OnSetLicenciasEnd)Delegate.Remove(m_OnSetLicenciasEnd, value);
            }
        }

        public static event __Delegate_OnReadFirmwaresEnd OnReadFirmwaresEnd
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_OnReadFirmwaresEnd = (__Delegate_OnReadFirmwaresEnd)Delegate.Combine(m_OnReadFirmwaresEnd, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_OnReadFirmwaresEnd = (__Delegate_OnReadFirmwaresEnd)Delegate.Remove(m_OnReadFirmwaresEnd, value);
            }
        }

        public static event __Delegate_OnReadFirmwareEnd OnReadFirmwareEnd
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_OnReadFirmwareEnd = (__Delegate_OnReadFirmwareEnd)Delegate.Combine(m_OnReadFirmwareEnd, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_OnReadFirmwareEnd = (__Delegate_OnReadFirmwareEnd)Delegate.Remove(m_OnReadFirmwareEnd, value);
            }
        }

        public static event __Delegate_OnSetFirmwareEnd OnSetFirmwareEnd
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_OnSetFirmwareEnd = (__Delegate_OnSetFirmwareEnd)Delegate.Combine(m_OnSetFirmwareEnd, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_OnSetFirmwareEnd = (__Delegate_OnSetFirmwareEnd)Delegate.Remove(m_OnSetFirmwareEnd, value);
            }
        }

        public static unsafe string GetURL()
        {
            // Builds a managed string by reading the native pointer up to its terminating null;
            // the native buffer is not kept.
            return new string(Module.VckUpdateClienteURL());
        }

        internal static void RaiseOnConnected()
        {
            VCKService.raise_OnConnected();
        }

        internal static void RaiseOnDisconnected()
        {
            VCKService.raise_OnDisconnected();
        }

        /// <summary>
        /// Progress and program-end values are passed on as plain ints, with no cast to RppSts.
        /// </summary>
        internal static void RaiseOnProgramProgress(int progreso)
        {
            VCKService.raise_OnProgramProgress(progreso);
        }

        internal static void RaiseOnProgramEnd(int resultado)
        {
            VCKService.raise_OnProgramEnd(resultado);
        }

        internal static void RaiseOnReadLicenciasEnd(int resultado)
        {
            // The int is cast to RppSts by position. For example, 5 becomes ErrSocket and 0
            // becomes OK. A value above 18 (ErrFirmwareComit) is still cast without error and
            // reaches handlers as an unnamed value.
            VCKService.raise_OnReadLicenciasEnd((RppSts)resultado);
        }

        internal static void RaiseOnSetLicenciasEnd(int resultado)
        {
            VCKService.raise_OnSetLicenciasEnd((RppSts)resultado);
        }

        internal static void RaiseOnReadFirmwaresEnd(int resultado)
        {
            VCKService.raise_OnReadFirmwaresEnd((RppSts)resultado);
        }

        internal static void RaiseOnReadFirmwareEnd(int resultado)
        {
            VCKService.raise_OnReadFirmwareEnd((RppSts)resultado);
        }

        internal static void RaiseOnSetFirmwareEnd(int resultado)
        {
            VCKService.raise_OnSetFirmwareEnd((RppSts)resultado);
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        protected static void raise_OnConnected()
        {
            // The handler is copied to a local before the null check, so the value tested is the
            // value invoked. Because the method holds the type lock, a handler that blocks also
            // blocks other raises and any subscribe or unsubscribe until it returns.
            VCKService.__Delegate_OnConnected handler = VCKService.m_OnConnected;
            if (handler != null)
            {
                handler.Invoke();
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        protected static void raise_OnDisconnected()
        {
            VCKService.__Delegate_OnDisconnected handler = VCKService.m_OnDisconnected;
            if (handler != null)
            {
                handler.Invoke();
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        protected static void raise_OnProgramProgress(int i1)
        {
            VCKService.__Delegate_OnProgramProgress handler = VCKService.m_OnProgramProgress;
            if (handler != null)
            {
                handler.Invoke(i1);
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        protected static void raise_OnProgramEnd(int i1)
        {
            VCKService.__Delegate_OnProgramEnd handler = VCKService.m_OnProgramEnd;
            if (handler != null)
            {
                handler.Invoke(i1);
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        protected static void raise_OnReadLicenciasEnd(RppSts i1)
        {
            VCKService.__Delegate_OnReadLicenciasEnd handler = VCKService.m_OnReadLicenciasEnd;
            if (handler != null)
            {
                handler.Invoke(i1);
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        protected static void raise_OnSetLicenciasEnd(RppSts i1)
        {
            VCKService.__Delegate_OnSetLicenciasEnd handler = VCKService.m_OnSetLicenciasEnd;
            if (handler != null)
            {
                handler.Invoke(i1);
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        protected static void raise_OnReadFirmwaresEnd(RppSts i1)
        {
            VCKService.__Delegate_OnReadFirmwaresEnd handler = VCKService.m_OnReadFirmwaresEnd;
            if (handler != null)
            {
                handler.Invoke(i1);
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        protected static void raise_OnReadFirmwareEnd(RppSts i1)
        {
            VCKService.__Delegate_OnReadFirmwareEnd handler = VCKService.m_OnReadFirmwareEnd;
            if (handler != null)
            {
                handler.Invoke(i1);
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        protected static void raise_OnSetFirmwareEnd(RppSts i1)
        {
            VCKService.__Delegate_OnSetFirmwareEnd handler = VCKService.m_OnSetFirmwareEnd;
            if (handler != null)
            {
                handler.Invoke(i1);
            }
        }

        /// <summary>
        /// The backing fields of the nine events, combined and removed through the accessors above;
        /// null means no subscriber.
        /// </summary>
        private static __Delegate_OnConnected m_OnConnected;

        private static __Delegate_OnDisconnected m_OnDisconnected;

        private static __Delegate_OnProgramProgress m_OnProgramProgress;

        private static __Delegate_OnProgramEnd m_OnProgramEnd;

        private static __Delegate_OnReadLicenciasEnd m_OnReadLicenciasEnd;

        private static __Delegate_OnSetLicenciasEnd m_OnSetLicenciasEnd;

        private static __Delegate_OnReadFirmwaresEnd m_OnReadFirmwaresEnd;

        private static __Delegate_OnReadFirmwareEnd m_OnReadFirmwareEnd;

        private static __Delegate_OnSetFirmwareEnd m_OnSetFirmwareEnd;

        public delegate void __Delegate_OnConnected();

        public delegate void __Delegate_OnDisconnected();

        public delegate void __Delegate_OnProgramProgress(int progreso);

        public delegate void __Delegate_OnProgramEnd(int resultado);

        public delegate void __Delegate_OnReadLicenciasEnd(RppSts resultado);

        public delegate void __Delegate_OnSetLicenciasEnd(RppSts resultado);

        public delegate void __Delegate_OnReadFirmwaresEnd(RppSts resultado);

        public delegate void __Delegate_OnReadFirmwareEnd(RppSts resultado);

        public delegate void __Delegate_OnSetFirmwareEnd(RppSts resultado);

        /// <summary>
        /// Values are numbered from 0 in declaration order, and the Raise methods cast the worker's
        /// ints by that order. Inserting or reordering members changes the meaning of every code
        /// after the change.
        /// </summary>
        public enum RppSts
        {
            OK,
            ErrVersion,
            ErrFuccion,
            ErrParametros,
            ErrDns,
            ErrSocket,
            ErrConnect,
            ErrSend,
            ErrRecv,
            ErrIdent,
            ErrChk,
            ErrFctCode,
            ErrFctLen,
            ErrErrCode,
            ErrLicenciasRead,
            ErrLicenciaSet,
            ErrFirmwaresRead,
            ErrFirmwareRead,
            ErrFirmwareComit
        }
    }
}
