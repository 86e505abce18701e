using System;
using System.Configuration;
using System.Runtime.InteropServices;
using Dalnolix.VibraCHECK.Entity;
using Dalnolix.VibraCHECK.Service;

namespace VCK.UDT.Service
{
	/// <summary>
	/// The update-centre half of the worker: one request per VCKRppMotor, to the centre that the
	/// program's settings VckUpdateHost and VckUpdatePort name.
	/// </summary>
	internal partial class Module
	{
		/// <summary>
		/// This client's version, which the centre compares with the lowest one it serves.
		/// </summary>
		internal const int VckClienteVersion = 1000;

		private const int VckRppCabecera = 10;
		private const int VckRppDatos = 80;
		private const int VckRppMaximo = 1 << 24;
		private const int VckLicenciaLargo = 38;
		private const int VckFirmwareLargo = 148;
		private const int VckUrlLargo = 256;

		private static unsafe sbyte* m_URL;

		/// <summary>
		/// Runs the request that m_RppFunction names, lets the next one start and raises its end.
		/// </summary>
		public static void VCKRppMotor()
		{
		    int funcion = Module.m_RppFunction;
		    int resultado = Module.VckRpp(funcion);
		    Module.VckRppFin(funcion, resultado);
		}

		private static unsafe void VckRppFin(int funcion, int resultado)
		{
		    Module.SetEvent(Module.m_RppEndEvent);
		    switch (funcion)
		    {
		        case 1: VCKService.RaiseOnReadLicenciasEnd(resultado); break;
		        case 2: VCKService.RaiseOnSetLicenciasEnd(resultado); break;
		        case 3: VCKService.RaiseOnReadFirmwaresEnd(resultado); break;
		        case 4: VCKService.RaiseOnReadFirmwareEnd(resultado); break;
		        case 5: VCKService.RaiseOnSetFirmwareEnd(resultado); break;
		    }
		}

		/// <summary>
		/// The address of a newer client that the centre sent with ErrVersion; empty when it sent
		/// none. The buffer lives as long as the program.
		/// </summary>
		public static unsafe sbyte* VckUpdateClienteURL()
		{
		    if (Module.m_URL == null)
		    {
		        Module.m_URL = (sbyte*) Marshal.AllocHGlobal(VckUrlLargo).ToPointer();
		        Module.m_URL[0] = 0;
		    }
		    return Module.m_URL;
		}

		private static int VckRpp(int funcion)
		{
		    byte[] datos;
		    int indice = funcion == 2 ? Module.m_LicenciaIndex : Module.m_FirmwareIndex;
		    int sts = Module.VckRppExchange(funcion, indice, out datos);
		    if (sts != (int) VCKService.RppSts.OK)
		    {
		        return sts;
		    }
		    switch (funcion)
		    {
		        case 1:
		            return Module.VckLicencias(datos);
		        case 2:
		            return Module.VckExchange(VckLicenciaCmd, datos) != null ? sts : (int) VCKService.RppSts.ErrLicenciaSet;
		        case 3:
		            return Module.VckFirmwares(datos);
		        case 4:
		            Module.m_Firmware = datos;
		            return sts;
		        default:
		            return Module.VckExchange(VckAplicarCmd, new byte[0]) != null ? sts : (int) VCKService.RppSts.ErrFirmwareComit;
		    }
		}

		/// <summary>
		/// Licence records: type, channel count, expiry year (2 bytes), month and day (a year of 0
		/// for none), and the model name (32 bytes).
		/// </summary>
		private static int VckLicencias(byte[] datos)
		{
		    int cantidad = Module.VckCantidad(datos, VckLicenciaLargo);
		    if (cantidad < 0)
		    {
		        return (int) VCKService.RppSts.ErrFctLen;
		    }
		    VckLicColeccion licencias = new VckLicColeccion();
		    for (int i = 0, p = 4; i < cantidad; i++, p += VckLicenciaLargo)
		    {
		        VckLic licencia = new VckLic();
		        licencia.SetLicencia((VckLic.TipoDeLicencia) datos[p]);
		        licencia.SetCantidadDeCanales(datos[p + 1]);
		        int anio = (datos[p + 2] << 8) | datos[p + 3];
		        if (anio != 0)
		        {
		            licencia.SetFechaDeVencimiento(new DateTime(anio, datos[p + 4], datos[p + 5]));
		        }
		        licencia.SetNombreDelModelo(Module.VckTexto(datos, p + 6, VckNombre));
		        licencias.Add(licencia);
		    }
		    VCKService.m_Licencias = licencias;
		    return (int) VCKService.RppSts.OK;
		}

		/// <summary>
		/// Firmware headers: name (32 bytes), version (2), language (16), description (64),
		/// hardware name (32) and hardware version (2).
		/// </summary>
		private static int VckFirmwares(byte[] datos)
		{
		    int cantidad = Module.VckCantidad(datos, VckFirmwareLargo);
		    if (cantidad < 0)
		    {
		        return (int) VCKService.RppSts.ErrFctLen;
		    }
		    PrgHdrColeccion firmwares = new PrgHdrColeccion();
		    for (int i = 0, p = 4; i < cantidad; i++, p += VckFirmwareLargo)
		    {
		        PrgHdr firmware = new PrgHdr();
		        firmware.SetPrgName(Module.VckTexto(datos, p, VckNombre));
		        firmware.SetPrgVersion((datos[p + 32] << 8) | datos[p + 33]);
		        firmware.SetPrgIdioma(Module.VckTexto(datos, p + 34, 16));
		        firmware.SetPrgDescription(Module.VckTexto(datos, p + 50, 64));
		        firmware.SetHdwName(Module.VckTexto(datos, p + 114, VckNombre));
		        firmware.SetHdwVersion((datos[p + 146] << 8) | datos[p + 147]);
		        firmwares.Add(firmware);
		    }
		    VCKService.m_Firmwares = firmwares;
		    return (int) VCKService.RppSts.OK;
		}

		/// <summary>
		/// A list is a count (4 bytes) and that many records; -1 when the length doesn't fit.
		/// </summary>
		private static int VckCantidad(byte[] datos, int registro)
		{
		    if (datos.Length < 4)
		    {
		        return -1;
		    }
		    int cantidad = (datos[0] << 24) | (datos[1] << 16) | (datos[2] << 8) | datos[3];
		    return cantidad >= 0 && datos.Length == 4 + (long) cantidad * registro ? cantidad : -1;
		}

		/// <summary>
		/// A centre frame is the ident "VCKU", the function code, an error code (0 in a request),
		/// the data length (4 bytes, network order), the data and a checksum, the low byte of the
		/// sum of all bytes before it. A request's data is the device's serial number (4 bytes),
		/// firmware and hardware versions (2 bytes each), firmware and hardware names (32 bytes
		/// each), this client's version (4 bytes) and the index of the licence or firmware
		/// (4 bytes); integers go in network order.
		/// </summary>
		private static unsafe int VckRppExchange(int funcion, int indice, out byte[] datos)
		{
		    datos = null;
		    VckIdent ident = VCKService.Ident;
		    if (ident == null)
		    {
		        return (int) VCKService.RppSts.ErrParametros;
		    }
		    IntPtr host = Marshal.StringToHGlobalAnsi(ConfigurationManager.AppSettings["VckUpdateHost"]);
		    hostent* he = Module.gethostbyname((sbyte*) host.ToPointer());
		    Marshal.FreeHGlobal(host);
		    if (he == null || he->h_addr_list[0] == null)
		    {
		        return (int) VCKService.RppSts.ErrDns;
		    }
		    sockaddr direccion = new sockaddr();
		    direccion.sa_family = 2;
		    *(ushort*) direccion.sa_data = Module.htons(ushort.Parse(ConfigurationManager.AppSettings["VckUpdatePort"]));
		    *(uint*) (direccion.sa_data + 2) = *(uint*) he->h_addr_list[0];
		    uint s = Module.socket(2, 1, 6);
		    if (s == uint.MaxValue)
		    {
		        return (int) VCKService.RppSts.ErrSocket;
		    }
		    sbyte* trama = (sbyte*) Marshal.AllocHGlobal(VckRppCabecera + VckRppDatos + 1).ToPointer();
		    try
		    {
		        int espera = 10000;
		        Module.setsockopt(s, 0xFFFF, 0x1006, (sbyte*) &espera, 4);
		        if (Module.connect(s, &direccion, sizeof(sockaddr)) != 0)
		        {
		            return (int) VCKService.RppSts.ErrConnect;
		        }
		        byte* t = (byte*) trama;
		        for (int i = 0; i < VckRppCabecera + VckRppDatos; i++)
		        {
		            t[i] = 0;
		        }
		        Module.Stringcpy(trama, "VCKU", 4);
		        t[4] = (byte) funcion;
		        Module.VckPoner(t + 6, VckRppDatos);
		        Module.VckPoner(t + 10, ident.SerialNumber);
		        t[14] = (byte) (ident.FirmwareVersion >> 8);
		        t[15] = (byte) ident.FirmwareVersion;
		        t[16] = (byte) (ident.HardwareVersion >> 8);
		        t[17] = (byte) ident.HardwareVersion;
		        Module.Stringcpy(trama + 18, ident.FirmwareName ?? "", VckNombre);
		        Module.Stringcpy(trama + 18 + VckNombre, ident.HardwareName ?? "", VckNombre);
		        Module.VckPoner(t + 82, VckClienteVersion);
		        Module.VckPoner(t + 86, indice);
		        int largo = VckRppCabecera + VckRppDatos;
		        t[largo] = (byte) Module.VckSuma(t, largo);
		        if (Module.send(s, trama, largo + 1, 0) != largo + 1)
		        {
		            return (int) VCKService.RppSts.ErrSend;
		        }
		        return Module.VckRppRespuesta(s, funcion, out datos);
		    }
		    finally
		    {
		        Marshal.FreeHGlobal((IntPtr) trama);
		        Module.closesocket(s);
		    }
		}

		private static unsafe int VckRppRespuesta(uint s, int funcion, out byte[] datos)
		{
		    datos = null;
		    sbyte* cabecera = stackalloc sbyte[VckRppCabecera];
		    if (!Module.VckRecv(s, cabecera, VckRppCabecera))
		    {
		        return (int) VCKService.RppSts.ErrRecv;
		    }
		    sbyte* ident = stackalloc sbyte[4];
		    Module.Stringcpy(ident, "VCKU", 4);
		    if (Module.memcmp(cabecera, ident, 4) != 0)
		    {
		        return (int) VCKService.RppSts.ErrIdent;
		    }
		    if (cabecera[4] != funcion)
		    {
		        return (int) VCKService.RppSts.ErrFctCode;
		    }
		    uint largo = Module.ntohl(*(uint*) (cabecera + 6));
		    if (largo > VckRppMaximo)
		    {
		        return (int) VCKService.RppSts.ErrFctLen;
		    }
		    sbyte* cuerpo = (sbyte*) Marshal.AllocHGlobal((int) largo + 1).ToPointer();
		    try
		    {
		        if (!Module.VckRecv(s, cuerpo, (int) largo + 1))
		        {
		            return (int) VCKService.RppSts.ErrRecv;
		        }
		        if ((byte) cuerpo[largo] != (byte) (Module.VckSuma((byte*) cabecera, VckRppCabecera) + Module.VckSuma((byte*) cuerpo, (int) largo)))
		        {
		            return (int) VCKService.RppSts.ErrChk;
		        }
		        int error = (byte) cabecera[5];
		        if (error == 1)
		        {
		            sbyte* url = Module.VckUpdateClienteURL();
		            uint n = Math.Min(largo, VckUrlLargo - 1);
		            Module.strncpy(url, cuerpo, n);
		            url[n] = 0;
		        }
		        if (error != 0)
		        {
		            return error < Module.VckRppErrores.Length ? (int) Module.VckRppErrores[error] : (int) VCKService.RppSts.ErrErrCode;
		        }
		        datos = new byte[largo];
		        Marshal.Copy((IntPtr) cuerpo, datos, 0, (int) largo);
		        return (int) VCKService.RppSts.OK;
		    }
		    finally
		    {
		        Marshal.FreeHGlobal((IntPtr) cuerpo);
		    }
		}

		/// <summary>
		/// The centre's error codes, by number.
		/// </summary>
		private static readonly VCKService.RppSts[] VckRppErrores =
		{
		    VCKService.RppSts.OK, VCKService.RppSts.ErrVersion, VCKService.RppSts.ErrFuccion,
		    VCKService.RppSts.ErrParametros, VCKService.RppSts.ErrLicenciasRead, VCKService.RppSts.ErrLicenciaSet,
		    VCKService.RppSts.ErrFirmwaresRead, VCKService.RppSts.ErrFirmwareRead, VCKService.RppSts.ErrFirmwareComit
		};

		private static unsafe bool VckRecv(uint s, sbyte* destino, int largo)
		{
		    for (int leido = 0; leido < largo; )
		    {
		        int n = Module.recv(s, destino + leido, largo - leido, 0);
		        if (n <= 0)
		        {
		            return false;
		        }
		        leido += n;
		    }
		    return true;
		}

		private static unsafe void VckPoner(byte* destino, int valor)
		{
		    destino[0] = (byte) (valor >> 24);
		    destino[1] = (byte) (valor >> 16);
		    destino[2] = (byte) (valor >> 8);
		    destino[3] = (byte) valor;
		}
	}
}
