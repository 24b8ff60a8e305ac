/*
 * Runs the service end to end: RunningService starts HttpApiTpvPCRedsys through its non-public
 * OnStart on a free loopback port, collects its log4net messages in one in-memory appender, and
 * calls OnStop when disposed. The tests post XML bodies over HTTP and check codigoRespuesta in the
 * XML answer, choosing the pin pad outcome for each request through the TPVPC_PINPAD environment
 * variable. Settings.Default, the log, the environment and the static state of
 * WrapperDllTpvPcLatente are shared by every test, so parallel runs are turned off for the
 * assembly and most tests reload settings or clear the log before the step they check.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Reflection;
using System.Threading.Tasks;
using System.Xml.Linq;
using log4net;
using log4net.Appender;
using log4net.Config;
using WinSvcWebApiTpvPCRedsys.Properties;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace WinSvcWebApiTpvPCRedsys.Tests
{
    /// <summary>The service started as the service host starts it, on a free port, with its log kept in memory.</summary>
    public sealed class RunningService : IDisposable
    {
        /// <summary>
        /// Static, so every RunningService instance and every test reads the same events; earlier
        /// runs leave their messages here until a test clears it.
        /// </summary>
        public static readonly MemoryAppender Log = new MemoryAppender();
        /// <summary>
        /// One client reused for every Post, while the few tests that send their own requests build
        /// a separate HttpClient.
        /// </summary>
        private static readonly HttpClient Client = new HttpClient();
        public readonly HttpApiTpvPCRedsys Service;
        /// <summary>
        /// Chosen when the instance is built, before the constructor body writes it into
        /// PuertoEscucha.
        /// </summary>
        public readonly int Port = FreePort();

        static RunningService()
        {
            // Runs once per test process and points the repository of the service's assembly at
            // Log, so the service's loggers write into memory rather than to a configured file.
            BasicConfigurator.Configure(LogManager.GetRepository(typeof(HttpApiTpvPCRedsys).Assembly), Log);
        }

        public RunningService()
        {
            // Reload discards values written by earlier tests; only then is PuertoEscucha
            // overridden, so that OnStart binds to the port picked above, as the start test checks
            // in the logged address.
            Settings.Default.Reload();
            Settings.Default["PuertoEscucha"] = Port.ToString();
            Service = Start();
        }

        public static int FreePort()
        {
            // Port 0 lets the operating system pick a free port; the listener is stopped as soon
            // as the number is read so the service can bind it afterwards.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        public static HttpApiTpvPCRedsys Start()
        {
            var service = new HttpApiTpvPCRedsys();
            // OnStart takes the service arguments as a string array; an empty one is passed.
            Call(service, "OnStart", new object[] { new string[0] });
            return service;
        }

        public static void Call(HttpApiTpvPCRedsys service, string method, params object[] args)
        {
            // These flags find only non-public instance methods, so a public or misspelled name
            // gives null and Invoke then fails; an exception thrown inside the method arrives
            // wrapped in a TargetInvocationException.
            typeof(HttpApiTpvPCRedsys).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(service, args);
        }

        public static string Logged()
        {
            // Joins all rendered messages with newlines so a single Contains can look across every
            // event logged since the last Clear.
            return string.Join("\n", Log.GetEvents().Select(e => e.RenderedMessage));
        }

        public XElement Post(string path, string body)
        {
            // Blocks on Result and does not check the status code; the body must still be XML,
            // which the error answers (AL0100, AL0201, KO) also are.
            HttpResponseMessage response = Client.PostAsync("http://localhost:" + Port + "/" + path, new StringContent(body)).Result;
            return XElement.Parse(response.Content.ReadAsStringAsync().Result);
        }

        public static string Code(XElement response)
        {
            // Expects the answer to have a resultado element: without it the second Element call
            // throws, while a missing codigoRespuesta just gives null.
            return (string)response.Element("resultado").Element("codigoRespuesta");
        }

        public void Dispose()
        {
            Call(Service, "OnStop");
            // Clears the pin pad outcome so that later tests start without one; a sale with no
            // outcome is denied with DN0190.
            Environment.SetEnvironmentVariable("TPVPC_PINPAD", null);
        }
    }

    public class ServiceStartStopTests
    {
        [Fact]
        public void StartServesAtTheConfiguredAddressAndStopClosesAndFinalizes()
        {
            string served;
            using (var running = new RunningService())
            {
                Assert.Contains("Sirviendo peticiones en: http://localhost:" + running.Port, RunningService.Logged());
                Assert.Equal(0, WrapperDllTpvPcLatente.StateDLL);
                served = "http://localhost:" + running.Port + "/Venta";
                // Cleared before Dispose runs, so the assertions after the using block see only
                // what OnStop logged.
                RunningService.Log.Clear();
            }
            Assert.Contains("Librería finalizada [0]", RunningService.Logged());
            Assert.Contains("Servicio detenido correctamente", RunningService.Logged());
            // The listener is closed after stopping, so the post fails to connect; Result wraps
            // that HttpRequestException in an AggregateException.
            var error = Assert.Throws<AggregateException>(() => new HttpClient().PostAsync(served, new StringContent("")).Result);
            Assert.IsType<HttpRequestException>(error.InnerException);
        }

        /// <summary>
        /// Each row breaks one setting: port 0 is out of range, 'seis' is not a number and is
        /// reported under 'Port', and an empty CodComercio is reported as null.
        /// </summary>
        [Theory]
        [InlineData("PuertoEscucha", "0", "El parámetro 'Puerto' presenta un valor [0] no válido.")]
        [InlineData("PuertoEscucha", "seis", "Revise la configuración del parámetro 'Port'.")]
        [InlineData("CodComercio", "", "El parámetro 'Comercio' presenta un valor nulo.")]
        public void BadSettingIsLoggedAndTheServiceStops(string name, string value, string reason)
        {
            Settings.Default.Reload();
            Settings.Default[name] = value;
            RunningService.Log.Clear();
            // Not wrapped in using: the bad setting makes the service log the reason and stop
            // itself, and no port is served.
            RunningService.Start();
            Assert.Contains(reason, RunningService.Logged());
            Assert.Contains("Servicio detenido correctamente", RunningService.Logged());
            Assert.DoesNotContain("Sirviendo peticiones", RunningService.Logged());
        }
    }

    public class VentaTests : IClassFixture<RunningService>
    {
        /// <summary>
        /// A valid sale: the amount uses a dot and two decimals, since '12,34' and '12.3' are
        /// rejected further down.
        /// </summary>
        private const string Venta = "<requestOperacion><importe>12.34</importe><factura>F1</factura></requestOperacion>";
        private readonly RunningService _svc;

        public VentaTests(RunningService svc)
        {
            _svc = svc;
            // xUnit builds a new test class instance for each test while the fixture and its
            // service are shared, so this keeps the 3-second delay from the concurrency test from
            // slowing the others.
            Environment.SetEnvironmentVariable("TPVPC_PINPAD_SEGUNDOS", null);
        }

        private XElement Pay(string pinpad, string body = Venta)
        {
            // The variable is process-wide, so it is set right before each post.
            Environment.SetEnvironmentVariable("TPVPC_PINPAD", pinpad);
            return _svc.Post("Venta", body);
        }

        [Fact]
        public void AuthorisedSaleAnswersAC0000WithTheHostData()
        {
            XElement rsp = Pay("AUTORIZADA");
            Assert.Equal("AC0000", RunningService.Code(rsp));
            XElement host = rsp.Element("respuestaHost");
            Assert.Equal("12.34", (string)host.Element("importe"));
            Assert.Equal("F1", (string)host.Element("factura"));
            // The merchant in the host data comes from the CodComercio setting, not from the
            // request.
            Assert.Equal(Settings.Default.CodComercio, (string)host.Element("comercio"));
            Assert.Equal("Autorizada", (string)host.Element("resultado"));
        }

        [Fact]
        public void UnsetPinPadDeniesTheSale()
        {
            Assert.Equal("DN0190", RunningService.Code(Pay(null)));
        }

        /// <summary>
        /// The detail in the description quotes the missing element name or the rejected amount in
        /// brackets; the '&lt;otra/&gt;' row passes an empty detail, so only the code is checked
        /// there.
        /// </summary>
        [Theory]
        [InlineData("<requestOperacion><factura>F1</factura></requestOperacion>", "'importe'")]
        [InlineData("<requestOperacion><importe>12,34</importe><factura>F1</factura></requestOperacion>", "[12,34]")]
        [InlineData("<requestOperacion><importe>12.3</importe><factura>F1</factura></requestOperacion>", "[12.3]")]
        [InlineData("<requestOperacion><importe>12.34</importe></requestOperacion>", "'factura'")]
        [InlineData("<otra/>", "")]
        public void InvalidRequestAnswersAL0201(string body, string detail)
        {
            XElement rsp = Pay("AUTORIZADA", body);
            Assert.Equal("AL0201", RunningService.Code(rsp));
            Assert.Contains(detail, (string)rsp.Element("resultado").Element("descripcion"));
            Assert.Null(rsp.Element("respuestaHost"));
        }

        /// <summary>
        /// Single letters P, T, G and A map to AL0400 to AL0403; 'DENEGADA:116' becomes DN0116, and
        /// an ERROR code such as SIS0051 is answered unchanged.
        /// </summary>
        [Theory]
        [InlineData("P", "AL0400")]
        [InlineData("T", "AL0401")]
        [InlineData("G", "AL0402")]
        [InlineData("A", "AL0403")]
        [InlineData("DENEGADA:116", "DN0116")]
        [InlineData("ERROR:SIS0051", "SIS0051")]
        public void EachPinPadOutcomeHasItsResultCode(string pinpad, string code)
        {
            Assert.Equal(code, RunningService.Code(Pay(pinpad)));
        }

        [Fact]
        public void RetriableErrorRestartsTheLibraryAndRetriesOnce()
        {
            // TPVPC0030 is retriable (see error_can_be_retried below), so the service restores the
            // library, retries and still answers the code; SIS0051 is not retriable and causes no
            // restore.
            RunningService.Log.Clear();
            XElement rsp = Pay("ERROR:TPVPC0030");
            Assert.Equal("TPVPC0030", RunningService.Code(rsp));
            Assert.Contains("La librería se restauró correctamente", RunningService.Logged());

            RunningService.Log.Clear();
            Pay("ERROR:SIS0051");
            Assert.DoesNotContain("La librería se restauró correctamente", RunningService.Logged());
        }

        [Fact]
        public void TimeoutIsResolvedByTheConsulta()
        {
            // A timeout is resolved by a consulta: an authorised outcome gives AC0001 with the
            // host data, while a denied or missing one gives DLL0002 with no respuestaHost.
            XElement rsp = Pay("TIMEOUT:AUTORIZADA", "<requestOperacion><importe>5.00</importe><factura>T1</factura></requestOperacion>");
            Assert.Equal("AC0001", RunningService.Code(rsp));
            Assert.Equal("T1", (string)rsp.Element("respuestaHost").Element("factura"));

            rsp = Pay("TIMEOUT:DENEGADA", "<requestOperacion><importe>5.00</importe><factura>T2</factura></requestOperacion>");
            Assert.Equal("DLL0002", RunningService.Code(rsp));
            Assert.Null(rsp.Element("respuestaHost"));

            Assert.Equal("DLL0002", RunningService.Code(Pay("TIMEOUT", "<requestOperacion><importe>5.00</importe><factura>T3</factura></requestOperacion>")));
        }

        [Fact]
        public void ZeroAmountRestartsTheLibrary()
        {
            // An amount of 0.00 restarts the library: the answer is AC0000 with a description
            // mentioning initialisation, and StateDLL ends at 0.
            XElement rsp = Pay("AUTORIZADA", "<requestOperacion><importe>0.00</importe><factura>F1</factura></requestOperacion>");
            Assert.Equal("AC0000", RunningService.Code(rsp));
            Assert.Contains("inicializada", (string)rsp.Element("resultado").Element("descripcion"));
            Assert.Equal(0, WrapperDllTpvPcLatente.StateDLL);
        }

        [Fact]
        public void LibraryInErrorIsRestoredBeforeTheSale()
        {
            // Finalizing the library directly takes it out of state 0; the sale still succeeds and
            // StateDLL is back at 0, so the request path restores the library first.
            WrapperDllTpvPcLatente.finalize_dll_tpvpc();
            Assert.Equal("AC0000", RunningService.Code(Pay("AUTORIZADA")));
            Assert.Equal(0, WrapperDllTpvPcLatente.StateDLL);
        }

        [Fact]
        public void WhileASaleIsInProgressAnotherAnswersAL0002AndThePeriodicCheckLeavesTheLibraryAlone()
        {
            Environment.SetEnvironmentVariable("TPVPC_PINPAD", "AUTORIZADA");
            // The 3-second pin pad delay keeps the first sale open while the second arrives;
            // SpinUntil waits up to 5 s for 'Petición correcta', which marks the first as
            // accepted.
            Environment.SetEnvironmentVariable("TPVPC_PINPAD_SEGUNDOS", "3");
            RunningService.Log.Clear();
            Task<XElement> first = Task.Run(() => _svc.Post("Venta", Venta));
            System.Threading.SpinWait.SpinUntil(() => RunningService.Logged().Contains("Petición correcta"), 5000);
            XElement second = _svc.Post("Venta", Venta);
            Assert.Equal("AL0002", RunningService.Code(second));
            // A changed _Comercio normally makes checkDLLlatente restart the library (see
            // PeriodicCheckRestartsTheLibraryAfterAConfigChange); with a sale in progress it must
            // log no restoration, and the first sale must still finish as AC0000.
            WrapperDllTpvPcLatente._Comercio = "otro";
            RunningService.Log.Clear();
            WrapperDllTpvPcLatente.checkDLLlatente(null);
            Assert.DoesNotContain("por rutina de restauración", RunningService.Logged());
            Assert.Equal("AC0000", RunningService.Code(first.Result));
        }

        private class UnreadableContent : HttpContent
        {
            /// <summary>
            /// Throws when the body is read, so the controller fails while taking the request;
            /// TryComputeLength returning false leaves the length unknown.
            /// </summary>
            protected override Task SerializeToStreamAsync(Stream stream, TransportContext context)
            {
                throw new IOException("El cliente se ha desconectado");
            }

            protected override bool TryComputeLength(out long length)
            {
                length = 0;
                return false;
            }
        }

        [Fact]
        public void RequestWhoseBodyCannotBeReadLeavesTheNextOneFree()
        {
            // Calls the controller directly instead of over HTTP; after the AL0100 answer the next
            // sale must succeed, which shows that a failed body read releases the in-progress
            // state.
            HttpResponseMessage failed = new VentaController().Post(new HttpRequestMessage { Content = new UnreadableContent() });
            Assert.Equal("AL0100", RunningService.Code(XElement.Parse(failed.Content.ReadAsStringAsync().Result)));
            Assert.Equal("AC0000", RunningService.Code(Pay("AUTORIZADA")));
        }

        private string AllowedOrigin(string origin)
        {
            // The body is invalid on purpose: the allowed-origin header is checked whatever the
            // answer code is.
            var request = new HttpRequestMessage(HttpMethod.Post, "http://localhost:" + _svc.Port + "/Venta") { Content = new StringContent("<otra/>") };
            request.Headers.Add("Origin", origin);
            IEnumerable<string> allowed;
            // Gives the single Access-Control-Allow-Origin value, or null when the response has no
            // such header.
            using (HttpResponseMessage response = new HttpClient().SendAsync(request).Result)
                return response.Headers.TryGetValues("Access-Control-Allow-Origin", out allowed) ? allowed.Single() : null;
        }

        [Fact]
        public void OnlyTheConfiguredOriginsMayCallFromABrowser()
        {
            // Written while the fixture's service is running; this takes effect because the CORS
            // attribute reads OrigenesCors on every request, splitting on commas and trimming the
            // spaces.
            Settings.Default["OrigenesCors"] = "http://tpv.example, http://caja.example";
            Assert.Equal("http://caja.example", AllowedOrigin("http://caja.example"));
            Assert.Null(AllowedOrigin("http://otro.example"));
        }

        [Fact]
        public void TestCnxRedsysAnswersOkOnlyWhenTheUrlIsServed()
        {
            Settings.Default["DestinosTestCnx"] = "tpvpc-i.redsys.es,127.0.0.1";
            string url = "http://127.0.0.1:" + RunningService.FreePort() + "/";
            var target = new HttpListener();
            target.Prefixes.Add(url);
            target.Start();
            // Answers one request and closes its response; after target.Close the same URL refuses
            // connections, so the second call gets KO.
            target.GetContextAsync().ContinueWith(c => c.Result.Response.Close());
            XElement ok = _svc.Post("TestCnxRedsys", "<requestOperacion><url>" + url + "</url></requestOperacion>");
            target.Close();
            Assert.Equal("OK", RunningService.Code(ok));

            XElement ko = _svc.Post("TestCnxRedsys", "<requestOperacion><url>" + url + "</url></requestOperacion>");
            Assert.Equal("KO", RunningService.Code(ko));
            Assert.Contains("No se pudo conectar", (string)ko.Element("resultado").Element("descripcion"));
        }

        [Theory]
        [InlineData("<requestOperacion></requestOperacion>", "Falta el parámetro obligatorio 'url'.")]
        [InlineData("<requestOperacion><url>ftp://127.0.0.1/</url></requestOperacion>", "no es una dirección http o https válida")]
        [InlineData("<requestOperacion><url>http://localhost:1/</url></requestOperacion>", "El destino 'localhost' del parámetro 'url' no está en 'DestinosTestCnx'.")]
        [InlineData("no xml", "excepción validando la petición")]
        public void TestCnxRedsysRejectsABadUrl(string body, string reason)
        {
            XElement ko = _svc.Post("TestCnxRedsys", body);
            Assert.Equal("KO", RunningService.Code(ko));
            Assert.Contains(reason, (string)ko.Element("resultado").Element("descripcion"));
        }
    }

    public class LibraryRulesTests
    {
        [Fact]
        public void CheckConfigDetectsChangesAndMissingValues()
        {
            Settings.Default.Reload();
            // The first call brings the stored values in line with the settings, so the second
            // reports OkNoChanges; a changed _Terminal then gives OkChanges and is copied back
            // from the settings, while an empty ClaveFirma gives KO.
            WrapperDllTpvPcLatente.checkConfig();
            Assert.Equal(RCConfig.OkNoChanges, WrapperDllTpvPcLatente.checkConfig());
            WrapperDllTpvPcLatente._Terminal = "1";
            Assert.Equal(RCConfig.OkChanges, WrapperDllTpvPcLatente.checkConfig());
            Assert.Equal(Settings.Default.Terminal, WrapperDllTpvPcLatente._Terminal);
            Settings.Default["ClaveFirma"] = "";
            Assert.Equal(RCConfig.KO, WrapperDllTpvPcLatente.checkConfig());
            // Undoes the emptied ClaveFirma for the tests that follow.
            Settings.Default.Reload();
        }

        [Fact]
        public void PeriodicCheckRestartsTheLibraryAfterAConfigChange()
        {
            Settings.Default.Reload();
            // The first run leaves the library in state 0 with the current settings; after
            // _Comercio changes, the next run finalizes and restarts it, as the log shows.
            WrapperDllTpvPcLatente.checkDLLlatente(null);
            Assert.Equal(0, WrapperDllTpvPcLatente.StateDLL);
            WrapperDllTpvPcLatente._Comercio = "otro";
            RunningService.Log.Clear();
            WrapperDllTpvPcLatente.checkDLLlatente(null);
            Assert.Contains("por cambios en la configuración", RunningService.Logged());
            Assert.Contains("Librería finalizada [0] por rutina de restauración.", RunningService.Logged());
            Assert.Equal(0, WrapperDllTpvPcLatente.StateDLL);
        }

        [Fact]
        public void ErrorDescriptionsAndCodes()
        {
            // Each table falls back to a 'No hay descripción asociada' text for codes it does not
            // know, such as -77 or '555'.
            Assert.StartsWith("No se ha especificado ningún valor en el elemento datosConf/datosComercio/comercio", TpvPcLatente.get_error_description_fnDllIniTpvpcLatente(-3));
            Assert.Equal("No hay descripción asociada a este error", TpvPcLatente.get_error_description_fnDllIniTpvpcLatente(-77));
            Assert.Equal("Se ha sobrepasado el TimeOut especificado por la aplicación.", TpvPcLatente.get_error_description_fnDllOperPinpad(-2));
            Assert.Equal("Disponible insuficiente.", TpvPcLatente.get_error_description_codigoRespuestaRedsys("116"));
            Assert.StartsWith("No hay descripción asociada", TpvPcLatente.get_error_description_codigoRespuestaRedsys("555"));
            Assert.True(TpvPcLatente.error_can_be_retried("TPVPC0030"));
            Assert.False(TpvPcLatente.error_can_be_retried("SIS0051"));

            var rc = new Resultado();
            // An alert code sets codigoRespuesta (AL0300 here) and adds the detail to its
            // description after a space; an empty detail leaves only the plain description.
            Common.set_resultado(ErroresAlerta.ErrorComunicacionesQualatro, "x", ref rc);
            Assert.Equal("AL0300", rc.codigoRespuesta);
            Assert.EndsWith(" x", rc.descripcion);
            Common.set_resultado(ErroresAlerta.PeticionNoValida, "", ref rc);
            Assert.Equal("AL0201", rc.codigoRespuesta);
            Assert.Equal("Petición recibida no es válida.", rc.descripcion);
        }
    }
}
