/*
 * Tests that drive the VCKService worker from the outside, each inside a Banco whose Dispose stops
 * the service and removes the device files. Requests go through Banco.Pedir, which pairs a call
 * with its end event and returns the status that the event carried. The firmware tests run in a
 * fixed order: Descargar connects, fills the firmware list and downloads one image, and only then
 * can Cargar send that image with FirmwareLoadInit. Removing the device file during a test acts as
 * unplugging the device.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Dalnolix.VibraCHECK.Entity;
using Dalnolix.VibraCHECK.Service;
using VCK.UDT.Service;
using Xunit;

namespace Dalnolix.Tests
{
    public class WorkerTests
    {
        private static VCKService.RppSts LeerFirmwares()
        {
            // The lambda handed to Pedir subscribes the handler before the request starts, so an
            // end event raised quickly is still caught.
            return Banco.Pedir(VCKService.ReadFirmwares, h => VCKService.OnReadFirmwaresEnd += r => h(r));
        }

        private static VCKService.RppSts LeerLicencias()
        {
            return Banco.Pedir(VCKService.ReadLicencias, h => VCKService.OnReadLicenciasEnd += r => h(r));
        }

        private static void Descargar(Banco banco)
        {
            banco.Conectar();
            Assert.Equal(VCKService.RppSts.OK, LeerFirmwares());
            // Firmwares is only filled by the list request above, so this index needs that call to
            // have returned OK first.
            Assert.Equal(VCKService.RppSts.OK, Banco.Pedir(() => VCKService.ReadFirmware(VCKService.Firmwares[1]), h => VCKService.OnReadFirmwareEnd += r => h(r)));
        }

        /// <summary>
        /// Sends the downloaded firmware; alAvanzar runs at each step of progress.
        /// </summary>
        private static int Cargar(List<int> progreso, Action<int> alAvanzar)
        {
            var hecho = new ManualResetEventSlim();
            // OnProgramEnd sets fin to 2 for a whole transfer, 1 for a cancel and 0 for a
            // communication error; -1 stays only if the event never came, and the wait below then
            // fails the test first.
            int fin = -1;
            // alAvanzar runs inside the progress handler, so the tests can act at an exact
            // percentage while the transfer is still running.
            VCKService.OnProgramProgress += p => { progreso.Add(p); alAvanzar(p); };
            VCKService.OnProgramEnd += r => { fin = r; hecho.Set(); };
            Assert.True(VCKService.FirmwareLoadInit());
            Assert.True(hecho.Wait(60000), "OnProgramEnd");
            return fin;
        }

        [Fact]
        public void InitConnectsWithTheDeviceAndUnpluggingDisconnects()
        {
            using (var banco = new Banco(centro: false))
            {
                var desconectado = new ManualResetEventSlim();
                VCKService.OnDisconnected += desconectado.Set;
                banco.Conectar();
                VckIdent ident = VCKService.Ident;
                // Serial number, names and versions come from the identity answer, and charge and
                // voltage from the battery answer read during connection; all of them must match
                // what the copied device.conf holds.
                Assert.Equal(new object[] { 40233, "VCK-FW", 31, "VCK-HW", 2, 80, 7600, true },
                    new object[] { ident.SerialNumber, ident.FirmwareName, ident.FirmwareVersion, ident.HardwareName, ident.HardwareVersion, VCKService.BatCarga, VCKService.BatTension, VCKService.Conectado });
                // VCKMotor's next battery read then fails, so it closes the handle and raises
                // OnDisconnected; it polls about every 100 ms, so 5 s is ample.
                File.Delete(banco.Dispositivo);
                Assert.True(desconectado.Wait(5000), "OnDisconnected");
                Assert.False(VCKService.Conectado);
            }
        }

        [Fact]
        public void AFirmwareIsListedDownloadedSentWholeAndApplied()
        {
            using (var banco = new Banco())
            {
                Descargar(banco);
                PrgHdr fw = VCKService.Firmwares[0];
                Assert.Equal(2, VCKService.Firmwares.Count);
                Assert.Equal(new object[] { "VCK-FW", 32, "Español", "Analizador de vibraciones, versión 32", "VCK-HW", 2 },
                    new object[] { fw.PrgName, fw.PrgVersion, fw.PrgIdioma, fw.PrgDescription, fw.HdwName, fw.HdwVersion });
                var progreso = new List<int>();
                Assert.Equal(2, Cargar(progreso, p => { }));
                // Progress must never go down. With 40000 bytes sent in 256-byte blocks, the first
                // block gives 256*100/40000 = 0, so several zeros in a row are expected.
                Assert.Equal(progreso.OrderBy(p => p), progreso);
                // The 0 comes from the report made before any block is sent, and the 100 from the
                // last block, where enviado equals the image length.
                Assert.Equal(new[] { 0, 100 }, new[] { progreso.First(), progreso.Last() });
                // The device writes what it received to the .img file, so equal bytes show that
                // each block landed at its offset.
                Assert.Equal(Module.m_Firmware, File.ReadAllBytes(banco.Dispositivo + ".img"));
                Assert.Equal(40000, Module.m_Firmware.Length);
                Assert.Equal(VCKService.RppSts.OK, Banco.Pedir(VCKService.SetFirmware, h => VCKService.OnSetFirmwareEnd += r => h(r)));
                Assert.Equal("32", banco.Dato("firmware_version"));
            }
        }

        [Fact]
        public void ACancelledTransferStopsAndDoesNotEndInTwo()
        {
            using (var banco = new Banco())
            {
                Descargar(banco);
                bool otraCarga = true;
                var progreso = new List<int>();
                // Progress 20 is first reached after 32 blocks (8192*100/40000 = 20). At that
                // point a second FirmwareLoadInit must be refused while this transfer runs, and
                // then the cancel stops the loop before the next block.
                int fin = Cargar(progreso, p => { if (p == 20) { otraCarga = VCKService.FirmwareLoadInit(); VCKService.FirmwareLoadCancel(); } });
                Assert.NotEqual(2, fin);
                Assert.False(otraCarga);
                // A value below 30 shows that the loop stopped within a few blocks of the cancel.
                Assert.True(progreso.Last() < 30);
                Assert.False(File.Exists(banco.Dispositivo + ".img"));
            }
        }

        [Fact]
        public void UnpluggingDuringATransferEndsInZero()
        {
            using (var banco = new Banco())
            {
                Descargar(banco);
                // Once the file is gone, the next block exchange returns null, so the loop breaks,
                // no end frame is sent and the result stays 0.
                Assert.Equal(0, Cargar(new List<int>(), p => { if (p == 20) File.Delete(banco.Dispositivo); }));
            }
        }

        [Fact]
        public void ADeviceThatBoughtNothingHasNoLicenceAndGetsNone()
        {
            using (var banco = new Banco())
            {
                banco.Conectar();
                Assert.Equal(VCKService.RppSts.OK, LeerLicencias());
                Assert.Empty(VCKService.Licencias);
                // With no purchase on record, setting an empty licence must fail and leave the
                // device without a licence_model line, for which Dato returns null.
                Assert.Equal(VCKService.RppSts.ErrLicenciaSet, Banco.Pedir(() => VCKService.SetLicencia(new VckLic()), h => VCKService.OnSetLicenciasEnd += r => h(r)));
                Assert.Null(banco.Dato("licence_model"));
            }
        }

        [Fact]
        public void ABoughtLicenceIsListedAndSetIntoTheDevice()
        {
            string compras = Path.GetTempFileName();
            // The key 40233 is the device's serial number, so this purchase belongs to the
            // connected device.
            File.WriteAllText(compras, "{\"40233\": [{\"type\": 0, \"channels\": 2, \"expiry\": \"2027-06-30\", \"model\": \"VCK 200 Pro\"}]}");
            using (var banco = new Banco(compras: compras))
            {
                banco.Conectar();
                Assert.Equal(VCKService.RppSts.OK, LeerLicencias());
                VckLic licencia = VCKService.Licencias[0];
                Assert.Equal(new object[] { 1, VckLic.TipoDeLicencia.Temporal, new DateTime(2027, 6, 30), 2, "VCK 200 Pro" },
                    new object[] { VCKService.Licencias.Count, licencia.Licencia, licencia.FechaDeVencimiento, licencia.CantidadDeCanales, licencia.NombreDelModelo });
                Assert.Equal(VCKService.RppSts.OK, Banco.Pedir(() => VCKService.SetLicencia(licencia), h => VCKService.OnSetLicenciasEnd += r => h(r)));
                Assert.Equal(new[] { "Temporal", "2", "2027-06-30", "VCK 200 Pro" },
                    new[] { banco.Dato("licence_type"), banco.Dato("licence_channels"), banco.Dato("licence_expiry"), banco.Dato("licence_model") });
            }
            File.Delete(compras);
        }

        [Fact]
        public void AnOutdatedClientGetsErrVersionAndTheNewerClientsAddress()
        {
            string datos = Path.GetTempFileName();
            // A minimum client version of 1001 makes this client outdated; the request fails and
            // GetURL returns newer_client_url.
            File.WriteAllText(datos, "{\"min_client_version\": 1001, \"newer_client_url\": \"http://localhost/nuevo.zip\", \"devices\": {}}");
            using (var banco = new Banco(datos: datos))
            {
                banco.Conectar();
                Assert.Equal(VCKService.RppSts.ErrVersion, LeerFirmwares());
                Assert.Equal("http://localhost/nuevo.zip", VCKService.GetURL());
            }
            File.Delete(datos);
        }

        [Fact]
        public void NoCentreListeningGivesErrConnect()
        {
            // No process listens on the port, so the worker cannot connect to the centre at all.
            using (var banco = new Banco(centro: false))
            {
                banco.Conectar();
                Assert.Equal(VCKService.RppSts.ErrConnect, LeerLicencias());
            }
        }

        /// <summary>
        /// A listener of the test's own answers one request with the frame given: ident,
        /// function, error code, data and the checksum's offset from the right one.
        /// </summary>
        [Theory]
        [InlineData("VCKU", 3, 0, 4, 1, VCKService.RppSts.ErrChk)]
        [InlineData("VCKX", 3, 0, 4, 0, VCKService.RppSts.ErrIdent)]
        [InlineData("VCKU", 1, 0, 4, 0, VCKService.RppSts.ErrFctCode)]
        [InlineData("VCKU", 3, 0, 5, 0, VCKService.RppSts.ErrFctLen)]
        [InlineData("VCKU", 3, 9, 0, 0, VCKService.RppSts.ErrErrCode)]
        [InlineData("VCKU", 3, 6, 0, 0, VCKService.RppSts.ErrFirmwaresRead)]
        public void ABadAnswerGivesItsCode(string ident, int funcion, int error, int largo, int desvio, VCKService.RppSts esperado)
        {
            using (var banco = new Banco(centro: false))
            {
                var oyente = new TcpListener(IPAddress.Loopback, int.Parse(Banco.Puerto));
                // ReuseAddress lets the port be bound again right after an earlier test's centre
                // released it.
                oyente.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
                oyente.Start();
                var centro = new Thread(() =>
                {
                    using (TcpClient cliente = oyente.AcceptTcpClient())
                    {
                        NetworkStream red = cliente.GetStream();
                        // A single Read takes up to 91 bytes of the request; its content is not
                        // checked, only that one request arrived.
                        red.Read(new byte[91], 0, 91);
                        // After the four ident bytes come the function, the error code, and zero
                        // bytes whose last one carries the data length.
                        var trama = new List<byte>(System.Text.Encoding.ASCII.GetBytes(ident)) { (byte) funcion, (byte) error, 0, 0, 0, (byte) largo };
                        trama.AddRange(new byte[largo]);
                        // The right checksum is the low byte of the sum of all bytes before it,
                        // and desvio is added to it, so a row with desvio 1 sends one more than
                        // the right value.
                        trama.Add((byte) (trama.Sum(b => b) + desvio));
                        red.Write(trama.ToArray(), 0, trama.Count);
                    }
                });
                // The listener is already started before Conectar, so the worker's first request
                // finds it.
                centro.Start();
                banco.Conectar();
                Assert.Equal(esperado, LeerFirmwares());
                // Join makes the answering thread finish before the listener stops and the Banco
                // is disposed.
                centro.Join();
                oyente.Stop();
            }
        }
    }
}
