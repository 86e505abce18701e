using System;
using System.Runtime.InteropServices;
using Dalnolix.VibraCHECK.Entity;
using Dalnolix.VibraCHECK.Service;

namespace VCK.UDT.Service
{
	/// <summary>
	/// The device half of the worker: the connection, the identity and battery, the restart and the
	/// firmware transfer. Each use of the device is one exchange inside the critical section.
	/// </summary>
	internal partial class Module
	{
		public static bool m_Conectado;
		public static volatile bool m_DoMotor;
		public static volatile bool m_PrgCancel;
		public static int m_RppFunction;
		public static int m_LicenciaIndex;
		public static int m_FirmwareIndex;
		public static unsafe void* m_FinishEvent;
		public static unsafe void* m_PrgStrEvent;
		public static unsafe void* m_PrgEndEvent;
		public static unsafe void* m_RppStrEvent;
		public static unsafe void* m_RppEndEvent;
		public static unsafe _RTL_CRITICAL_SECTION* m_Seccion;
		public static unsafe void* m_Handle;
		public static int m_BatCarga;
		public static int m_BatTension;
		/// <summary>
		/// The image that the last ReadFirmware downloaded, which VCKPrgMotor sends.
		/// </summary>
		public static byte[] m_Firmware;

		private const byte VckIdentCmd = 1;
		private const byte VckBateriaCmd = 2;
		private const byte VckResetCmd = 3;
		internal const byte VckLicenciaCmd = 4;
		private const byte VckBloqueCmd = 5;
		private const byte VckFinCmd = 6;
		internal const byte VckAplicarCmd = 7;
		private const int VckBloque = 256;
		private const int VckNombre = 32;

		public static unsafe void VCKMotor()
		{
		    if (!Module.m_Conectado)
		    {
		        void* handle;
		        if (Module.FT_Open(0, &handle) != 0)
		        {
		            return;
		        }
		        Module.m_Handle = handle;
		        if (Module.FT_SetBaudRate(handle, 115200) != 0 || Module.FT_SetDataCharacteristics(handle, 8, 0, 0) != 0
		            || Module.FT_SetTimeouts(handle, 500, 500) != 0 || Module.FT_SetLatencyTimer(handle, 2) != 0
		            || Module.FT_SetUSBParameters(handle, 4096, 4096) != 0 || !Module.VckLeerIdent() || !Module.VckLeerBateria())
		        {
		            Module.VckCerrar();
		            return;
		        }
		        Module.m_Conectado = true;
		        VCKService.RaiseOnConnected();
		    }
		    else if (!Module.VckLeerBateria())
		    {
		        Module.VckCerrar();
		        VCKService.RaiseOnDisconnected();
		    }
		}

		/// <summary>
		/// One run per FirmwareLoadInit. Ends with 2 when the device took the whole image, 1 on a
		/// cancel and 0 on a communication error.
		/// </summary>
		public static void VCKPrgMotor()
		{
		    byte[] imagen = Module.m_Firmware;
		    int resultado = 0;
		    int enviado = 0;
		    VCKService.RaiseOnProgramProgress(0);
		    while (imagen != null && enviado < imagen.Length && !Module.m_PrgCancel)
		    {
		        int largo = Math.Min(VckBloque, imagen.Length - enviado);
		        byte[] bloque = new byte[largo + 4];
		        Buffer.BlockCopy(BitConverter.GetBytes(enviado), 0, bloque, 0, 4);
		        Buffer.BlockCopy(imagen, enviado, bloque, 4, largo);
		        if (Module.VckExchange(VckBloqueCmd, bloque) == null)
		        {
		            break;
		        }
		        enviado += largo;
		        VCKService.RaiseOnProgramProgress(enviado * 100 / imagen.Length);
		    }
		    if (Module.m_PrgCancel)
		    {
		        resultado = 1;
		    }
		    else if (imagen != null && enviado == imagen.Length)
		    {
		        byte[] fin = new byte[8];
		        Buffer.BlockCopy(BitConverter.GetBytes(imagen.Length), 0, fin, 0, 4);
		        Buffer.BlockCopy(BitConverter.GetBytes(Module.VckSuma(imagen, imagen.Length)), 0, fin, 4, 4);
		        if (Module.VckExchange(VckFinCmd, fin) != null)
		        {
		            resultado = 2;
		        }
		    }
		    VCKService.RaiseOnProgramEnd(resultado);
		}

		/// <summary>
		/// A device frame is 0xA5 (0x5A in the answer), the command, the data length in two bytes,
		/// the data and a checksum, the low byte of the sum of all bytes before it; integers in the
		/// data are little endian. The device answers with the same command, or with another one
		/// when it refuses. Returns the answer's data, or null when the exchange failed.
		/// </summary>
		internal static unsafe byte[] VckExchange(byte cmd, byte[] datos)
		{
		    byte[] trama = new byte[datos.Length + 5];
		    trama[0] = 0xA5;
		    trama[1] = cmd;
		    trama[2] = (byte) datos.Length;
		    trama[3] = (byte) (datos.Length >> 8);
		    Buffer.BlockCopy(datos, 0, trama, 4, datos.Length);
		    trama[trama.Length - 1] = (byte) Module.VckSuma(trama, trama.Length - 1);
		    byte[] cabecera = new byte[4];
		    Module.EnterCriticalSection(Module.m_Seccion);
		    try
		    {
		        if (Module.m_Handle == null || !Module.VckWrite(trama) || !Module.VckRead(cabecera)
		            || cabecera[0] != 0x5A || cabecera[1] != cmd)
		        {
		            return null;
		        }
		        byte[] respuesta = new byte[cabecera[2] | (cabecera[3] << 8)];
		        byte[] chk = new byte[1];
		        if (!Module.VckRead(respuesta) || !Module.VckRead(chk)
		            || chk[0] != (byte) (Module.VckSuma(cabecera, 4) + Module.VckSuma(respuesta, respuesta.Length)))
		        {
		            return null;
		        }
		        return respuesta;
		    }
		    finally
		    {
		        Module.LeaveCriticalSection(Module.m_Seccion);
		    }
		}

		/// <summary>
		/// Closes the device, if open, and clears the connection.
		/// </summary>
		internal static unsafe void VckCerrar()
		{
		    Module.EnterCriticalSection(Module.m_Seccion);
		    if (Module.m_Handle != null)
		    {
		        Module.FT_Close(Module.m_Handle);
		    }
		    Module.m_Handle = null;
		    Module.m_Conectado = false;
		    Module.LeaveCriticalSection(Module.m_Seccion);
		}

		/// <summary>
		/// The sum of the first Len bytes; a frame's checksum is its low byte.
		/// </summary>
		internal static unsafe int VckSuma(byte[] datos, int largo)
		{
		    fixed (byte* p = datos)
		    {
		        return Module.VckSuma(p, largo);
		    }
		}

		internal static unsafe int VckSuma(byte* datos, int largo)
		{
		    int suma = 0;
		    for (int i = 0; i < largo; i++)
		    {
		        suma += datos[i];
		    }
		    return suma;
		}

		private static unsafe bool VckWrite(byte[] datos)
		{
		    uint escritos;
		    fixed (byte* p = datos)
		    {
		        return Module.FT_Write(Module.m_Handle, p, (uint) datos.Length, &escritos) == 0 && escritos == datos.Length;
		    }
		}

		private static unsafe bool VckRead(byte[] datos)
		{
		    uint leidos = 0;
		    fixed (byte* p = datos)
		    {
		        return datos.Length == 0 || (Module.FT_Read(Module.m_Handle, p, (uint) datos.Length, &leidos) == 0 && leidos == datos.Length);
		    }
		}

		/// <summary>
		/// The identity answer: serial number (4 bytes), firmware and hardware versions (2 bytes
		/// each), then the firmware and hardware names (32 bytes each, zero-padded).
		/// </summary>
		private static bool VckLeerIdent()
		{
		    byte[] r = Module.VckExchange(VckIdentCmd, new byte[0]);
		    if (r == null || r.Length != 8 + 2 * VckNombre)
		    {
		        return false;
		    }
		    VckIdent ident = new VckIdent();
		    ident.SetSerialNumber(BitConverter.ToInt32(r, 0));
		    ident.SetFirmwareVersion(BitConverter.ToUInt16(r, 4));
		    ident.SetHardwareVersion(BitConverter.ToUInt16(r, 6));
		    ident.SetFirmwareName(Module.VckTexto(r, 8, VckNombre));
		    ident.SetHardwareName(Module.VckTexto(r, 8 + VckNombre, VckNombre));
		    VCKService.m_Ident = ident;
		    return true;
		}

		/// <summary>
		/// The battery answer: charge in % (1 byte) and voltage in mV (2 bytes).
		/// </summary>
		private static bool VckLeerBateria()
		{
		    byte[] r = Module.VckExchange(VckBateriaCmd, new byte[0]);
		    if (r == null || r.Length != 3)
		    {
		        return false;
		    }
		    Module.m_BatCarga = r[0];
		    Module.m_BatTension = BitConverter.ToUInt16(r, 1);
		    return true;
		}

		internal static bool VckReset()
		{
		    return Module.VckExchange(VckResetCmd, new byte[0]) != null;
		}

		/// <summary>
		/// A zero-padded UTF-8 text of at most Len bytes.
		/// </summary>
		internal static string VckTexto(byte[] datos, int inicio, int largo)
		{
		    int n = 0;
		    while (n < largo && datos[inicio + n] != 0)
		    {
		        n++;
		    }
		    return System.Text.Encoding.UTF8.GetString(datos, inicio, n);
		}
	}
}
