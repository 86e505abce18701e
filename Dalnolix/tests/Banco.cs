using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Dalnolix.VibraCHECK.Service;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Dalnolix.Tests
{
    /// <summary>
    /// The bench of a test: a copy of the device stand-in's data, plugged in, and the update-centre
    /// stand-in listening where the settings point, with the shipped data or the test's own.
    /// </summary>
    public sealed class Banco : IDisposable
    {
        public static readonly string Raiz = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."));
        public static readonly string Puerto = ConfigurationManager.AppSettings["VckUpdatePort"];
        public readonly string Dispositivo = Path.GetTempFileName();
        private readonly Process m_Centro;

        public Banco(bool centro = true, string datos = null, string compras = null)
        {
            new VCKService();
            File.Copy(Path.Combine(Raiz, "stubs", "device.conf"), Dispositivo, true);
            Environment.SetEnvironmentVariable("VCK_DEVICE", Dispositivo);
            if (centro)
            {
                m_Centro = Process.Start(new ProcessStartInfo("python3",
                    string.Join(" ", Path.Combine(Raiz, "stubs", "centre", "centre.py"), datos ?? Path.Combine(Raiz, "stubs", "centre", "centre.json"), Puerto, compras))
                    { UseShellExecute = false, RedirectStandardOutput = true });
                Assert.Equal("centre listening", m_Centro.StandardOutput.ReadLine());
            }
        }

        /// <summary>
        /// Starts the worker and waits until it has the device.
        /// </summary>
        public void Conectar()
        {
            var conectado = new ManualResetEventSlim();
            VCKService.OnConnected += conectado.Set;
            VCKService.Init();
            Assert.True(conectado.Wait(10000), "OnConnected");
        }

        public string Dato(string clave)
        {
            foreach (string linea in File.ReadAllLines(Dispositivo))
            {
                if (linea.StartsWith(clave + "="))
                {
                    return linea.Substring(clave.Length + 1);
                }
            }
            return null;
        }

        /// <summary>
        /// Runs a request and waits for the end event that it raises.
        /// </summary>
        public static VCKService.RppSts Pedir(Func<bool> pedido, Action<Action<VCKService.RppSts>> fin)
        {
            var hecho = new ManualResetEventSlim();
            var resultado = VCKService.RppSts.OK;
            fin(r => { resultado = r; hecho.Set(); });
            Assert.True(pedido());
            Assert.True(hecho.Wait(20000), "end of the request");
            return resultado;
        }

        public void Dispose()
        {
            if (m_Centro != null)
            {
                m_Centro.Kill();
                m_Centro.WaitForExit();
            }
            VCKService.End();
            File.Delete(Dispositivo);
            File.Delete(Dispositivo + ".img");
        }
    }
}
