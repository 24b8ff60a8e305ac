/*
 * Windows service that hosts a self-hosted ASP.NET Web API over HTTP on a configured address and
 * port. OnStart reads the settings and refuses to start if a required one is empty. It then calls
 * WrapperDllTpvPcLatente.checkDLLlatente once and afterwards on a timer, and opens the HTTP server
 * with a {controller}/{id} route and JSON or XML formatters chosen by a "type" query parameter.
 * Both outcomes of OnStart are written to the log4net logger in Program and to the Windows event
 * log, and a failed start stops the service. OnStop disposes the timer, closes the server and
 * calls TpvPcLatente.fnDllParaTpvpcLatente before logging the stop.
 */
using System;
using System.ServiceProcess;
using System.ComponentModel;
using System.Diagnostics;
using System.Configuration;
using System.Web.Http;
using System.Web.Http.SelfHost;
using System.Web.Http.Cors;

namespace WinSvcWebApiTpvPCRedsys
{
    public class HttpApiTpvPCRedsys : ServiceBase
    {
        private HttpSelfHostServer _server = null;
        private HttpSelfHostConfiguration _config = null;
        /// <summary>
        /// Periodic timer for the library check. It is created in OnStart and disposed in OnStop.
        /// </summary>
        private System.Threading.Timer _timerCheckDLL = null;
        private IContainer components;

        public HttpApiTpvPCRedsys()
        {
            InitializeComponent();
            // Turns off ServiceBase's automatic start and stop entries, since OnStart and OnStop
            // write their own event log entries.
            this.AutoLog = false;
        }

        protected override void OnStart(string[] args)
        {
            // Becomes true only once the server is open. It decides whether the result is logged
            // as an error followed by Stop, or as information.
            bool start = false;
            string strResultado = string.Empty;

            try
            {
                Program.log.Info(SystemInfo.Attributes.get_module_name() + " [" + SystemInfo.Attributes.get_module_version() + "]");

                // Recupero la configuración del servicio
                string _DireccionEscucha = WinSvcWebApiTpvPCRedsys.Properties.Settings.Default.DireccionEscucha;
                string _PuertoEscucha = WinSvcWebApiTpvPCRedsys.Properties.Settings.Default.PuertoEscucha;
                string strURINotif = "http://" + _DireccionEscucha + ":" + _PuertoEscucha;
                string _CodigoComercio = WinSvcWebApiTpvPCRedsys.Properties.Settings.Default.CodComercio;
                string _NumTerminal = WinSvcWebApiTpvPCRedsys.Properties.Settings.Default.Terminal;
                string _ClaveCifradoFirma = WinSvcWebApiTpvPCRedsys.Properties.Settings.Default.ClaveFirma;
                string _PuertoComunicaciones = WinSvcWebApiTpvPCRedsys.Properties.Settings.Default.PuertoComunicaciones;
                string _VersionProtocoloTpvPC = WinSvcWebApiTpvPCRedsys.Properties.Settings.Default.VersionProtocoloTpvPC;

                // Checks run in order, and the first empty setting sets the message. Later
                // settings are not checked, and neither the timer nor the server is created.
                if (string.IsNullOrEmpty(_DireccionEscucha))
                {
                    strResultado = "No se pudo iniciar el servicio. El parámetro 'Direccion' presenta un valor nulo.";
                }
                else if (string.IsNullOrEmpty(_PuertoEscucha))
                {
                    strResultado = "No se pudo iniciar el servicio. El parámetro 'Puerto' presenta un valor nulo.";
                }
                else if(string.IsNullOrEmpty(_CodigoComercio))
                {
                    strResultado = "No se pudo iniciar el servicio. El parámetro 'Comercio' presenta un valor nulo.";
                }
                else if(string.IsNullOrEmpty(_NumTerminal))
                {
                    strResultado = "No se pudo iniciar el servicio. El parámetro 'Terminal' presenta un valor nulo.";
                }
                else if(string.IsNullOrEmpty(_ClaveCifradoFirma))
                {
                    strResultado = "No se pudo iniciar el servicio. El parámetro 'Clave' presenta un valor nulo.";
                }
                else if(string.IsNullOrEmpty(_PuertoComunicaciones))
                {
                    strResultado = "No se pudo iniciar el servicio. El parámetro 'PuertoComunicaciones' presenta un valor nulo.";
                }
                else if(string.IsNullOrEmpty(_VersionProtocoloTpvPC))
                {
                    strResultado = "No se pudo iniciar el servicio. El parámetro 'VersionProtocoloTpvPC' presenta un valor nulo.";
                }
                else
                { 
                    // Runs the check once immediately with null state, so the first check does not
                    // wait a whole timer period.
                    WrapperDllTpvPcLatente.checkDLLlatente(null);
                    // The setting is in seconds and the timer needs milliseconds: 60 gives 60000.
                    // The same value is used as due time and period. With 0, the callback runs
                    // once right away and does not repeat.
                    int iPeriodo = WinSvcWebApiTpvPCRedsys.Properties.Settings.Default.TiempoComprobacionDLLTpvLatenteSegundos * 1000;
                    // The callback runs on thread-pool threads, independent of the HTTP requests
                    // being served.
                    _timerCheckDLL = new System.Threading.Timer(WrapperDllTpvPcLatente.checkDLLlatente, null, iPeriodo, iPeriodo);

                    // Create server configuration
                    UInt16 uPuertoEscucha = Convert.ToUInt16(_PuertoEscucha);

                    // Convert.ToUInt16 above throws FormatException for non-numeric text and
                    // OverflowException outside 0..65535 (for example "70000"); both are caught
                    // below. Zero parses and is rejected here. The timer already exists at this
                    // point and is disposed when Stop reaches OnStop.
                    if (uPuertoEscucha == 0)
                    {
                        strResultado = "No se pudo iniciar el servicio. El parámetro 'Puerto' presenta un valor [" + uPuertoEscucha.ToString() + "] no válido.";
                    }
                    else
                    {

                        _config = new HttpSelfHostConfiguration(strURINotif);
                        // Registers EnableCorsOrigenesAttribute as the CORS policy provider for
                        // the whole configuration.
                        _config.EnableCors(new EnableCorsOrigenesAttribute());
                        _config.Routes.MapHttpRoute(
                            name: "DefaultApi",
                            routeTemplate: "{controller}/{id}",
                            defaults: new { id = System.Web.Http.RouteParameter.Optional }
                        );

                        // Escuchamos por json ó por xml dependiendo de la URI de la petición
                        _config.Formatters.JsonFormatter.MediaTypeMappings.Add(new System.Net.Http.Formatting.QueryStringMapping("type", "json", new System.Net.Http.Headers.MediaTypeHeaderValue("application/json")));
                        // XML bodies use XmlSerializer rules, the same ones Common.stringify uses.
                        // "?type=json" forces JSON and "?type=xml" forces XML; without the
                        // parameter, normal content negotiation applies.
                        _config.Formatters.XmlFormatter.UseXmlSerializer = true;
                        _config.Formatters.XmlFormatter.MediaTypeMappings.Add(new System.Net.Http.Formatting.QueryStringMapping("type", "xml", new System.Net.Http.Headers.MediaTypeHeaderValue("application/xml")));
                                            
                        _server = new HttpSelfHostServer(_config);
                        // Blocks until the listener is open. A failure to open arrives wrapped in
                        // an AggregateException, handled below.
                        _server.OpenAsync().Wait();
                        start = true;

                        strResultado = "Servicio arrancado correctamente.\r\nSirviendo peticiones en: " + strURINotif;

                    }

                }
            }
            catch(ConfigurationException ex)
            {
                // Raised when the application settings cannot be read.
                strResultado = "No se pudo iniciar el servicio por errores en la configuración. " + ex.Message + "\r\nRevise la configuración."; 
            }
            catch(FormatException ex)
            {
                // FormatException and OverflowException here come from the port conversion, so the
                // message points at the port setting.
                strResultado = "No se pudo iniciar el servicio por errores en la configuración. " + ex.Message + "\r\nRevise la configuración del parámetro 'Port'."; 
            }
            catch (OverflowException ex)
            {
                strResultado = "No se pudo iniciar el servicio por errores en la configuración. " + ex.Message + "\r\nRevise la configuración del parámetro 'Port'.";
            }
            catch (AggregateException ex)
            {
                // Appends each inner exception's message on its own line after the outer message.
                strResultado = "No se pudo iniciar el servicio. " + ex.Message + "\r\n";
                foreach (Exception error in ex.InnerExceptions)
                {
                    strResultado += error.Message + "\r\n";
                }
            }
            catch (Exception ex)
            {
                // Any other exception is reported with its full ToString text, including the stack
                // trace.
                strResultado = "No se pudo iniciar el servicio. " + ex.ToString();
            }

            if (!start)
            {
                // CRLF is replaced with spaces so each log and event log entry is one line.
                Program.log.Error(strResultado.Replace("\r\n", " "));
                strResultado = strResultado.Replace("\r\n", " ");
                EventLog.WriteEntry(strResultado, System.Diagnostics.EventLogEntryType.Error);
                // Stopping from inside OnStart ends the service, so it never runs without a
                // listener.
                this.Stop();
            }
            else
            {
                Program.log.Info(strResultado.Replace("\r\n", " "));
                strResultado = strResultado.Replace("\r\n", " ");
                EventLog.WriteEntry(strResultado, System.Diagnostics.EventLogEntryType.Information);
            }
        }

        /// <summary>
        /// Each resource is released only if it was created, then nulled. This makes the method
        /// safe to reach from the Stop call in a failed OnStart.
        /// </summary>
        protected override void OnStop()
        {
            if (_timerCheckDLL != null)
            {
                _timerCheckDLL.Dispose();
                _timerCheckDLL = null;
            }

            if (_server != null)
            {
                // Waits for the server to finish closing before disposing it.
                _server.CloseAsync().Wait();
                _server.Dispose();
                _server = null;
            }

            // Called unconditionally, even when OnStart failed before the server opened. The
            // return value is only logged.
            int iRetorno = TpvPcLatente.fnDllParaTpvpcLatente();
            Program.log.Info("Librería finalizada [" + iRetorno + "]");

            string strResultado = "Servicio detenido correctamente";

            Program.log.Info(strResultado);
            EventLog.WriteEntry(strResultado, System.Diagnostics.EventLogEntryType.Information);
        }

        /// <summary>
        /// Disposes the designer components container when disposing managed resources, then defers
        /// to ServiceBase.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// ServiceName identifies the service to the Service Control Manager and is the source for
        /// this service's event log entries.
        /// </summary>
        private void InitializeComponent()
        {
            this.ServiceName = "HttpApiTpvPCRedsys";
        }

    }
}
