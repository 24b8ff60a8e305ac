/*
 * Handles a POST sale request from start to finish. Post takes a process-wide mutex.
 * ValidarPeticion deserializes and checks the XML body. EnviarPeticionPagoRedsys then drives the
 * TpvPcLatente library through a PinPad payment, restarting the library context or querying by
 * invoice when the return code or response calls for it. Every step writes its outcome into the
 * shared responseOperacion through Common.set_resultado, and later steps overwrite earlier codes.
 * WrapperDllTpvPcLatente.checkDLLlatente takes the same mutex, so a payment and the periodic
 * library check never run at the same time.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net.Http;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Http;
using WinSvcWebApiTpvPCRedsys;
using System.Xml.Serialization;
using System.Web.Http.Cors;
using System.Threading;

namespace WinSvcWebApiTpvPCRedsys
{
    [EnableCorsOrigenes]
    public class VentaController : ApiController
    {

        //Al tratarse de un recurso compartido, se necesitan mecanismos de sincronización
        //para la atención de las peticiones
        //(también la rutina periódica de comprobación de la librería)
        internal static Mutex mut = new Mutex();

        /// <summary>
        /// Permite validar una petición de la aplicación cliente
        /// </summary>
        /// <param name="RequestContent"></param>
        /// <param name="Peticion"></param>
        /// <returns></returns>
        private bool ValidarPeticion(ref String RequestContent,
                                     ref requestOperacion Peticion,
                                     ref responseOperacion Respuesta)
        {
            // Stays false unless every check passes. Each failing branch records PeticionNoValida
            // with its own message.
            bool bolResult = false;

            try
            {
                string msg = string.Empty;
                // Deserializing can throw InvalidOperationException for malformed or unexpected
                // XML. That lands in the first catch and is reported as PeticionNoValida rather
                // than as a validation exception.
                XmlSerializer serializer = new XmlSerializer(typeof(requestOperacion));

                StringReader stringReader = new StringReader(RequestContent);
                // Peticion is a ref parameter, so the caller's variable receives the parsed
                // request even when a later check rejects it.
                Peticion = (requestOperacion)serializer.Deserialize(stringReader);


                // The checks run in a fixed order (importe present, importe format, factura
                // present), and only the first failure is reported.
                if (string.IsNullOrEmpty(Peticion.importe))
                {
                    msg = "Falta el parámetro obligatorio 'importe'.";

                    Common.set_resultado(ErroresAlerta.PeticionNoValida, msg, ref Respuesta.resultado);
                    Program.log.Warn("Petición no válida. " + msg);
                }
                else if (!Regex.IsMatch(Peticion.importe, @"^\d{1,9}\.\d{2}$"))
                {
                    // Reached when importe fails the pattern of one to nine digits, a dot and
                    // exactly two decimals. "12.50" passes, while "12.5", "12" or a ten-digit
                    // integer part fail. "0.00" passes here and is treated later as a library
                    // reset request.
                    msg = "El parámetro 'importe' presenta un valor incorrecto [" + Peticion.importe + "].";

                    Common.set_resultado(ErroresAlerta.PeticionNoValida, msg, ref Respuesta.resultado);
                    Program.log.Warn("Petición no válida. " + msg);
                }
                else if (string.IsNullOrEmpty(Peticion.factura))
                {
                    msg = "Falta el parámetro obligatorio 'factura'.";

                    Common.set_resultado(ErroresAlerta.PeticionNoValida, msg, ref Respuesta.resultado);
                    Program.log.Warn("Petición no válida. " + msg);
                }
                else
                {
                    // Only logged; the result keeps the Success code that Post set before
                    // validation.
                    Program.log.Info("Petición correcta");
                    bolResult = true;
                }
            }
            catch (InvalidOperationException ioex)
            {
                Common.set_resultado(ErroresAlerta.PeticionNoValida, ioex.Message, ref Respuesta.resultado);
            }
            catch (Exception ex)
            {
                // Any other exception is reported as ExcepcionValidacionPeticion, and the method
                // returns false.
                Common.set_resultado(ErroresAlerta.ExcepcionValidacionPeticion, ex.Message, ref Respuesta.resultado);
            }

            return bolResult;
        }

        private bool EnviarPeticionPagoQualatro(ref requestOperacion Peticion,
                                                 ref responseOperacion Respuesta)
        {
            // Returns true, so a validated request always goes on to EnviarPeticionPagoRedsys.
            bool bolResult = true;

            return bolResult;
        }

        private bool EnviarPeticionPagoRedsys(ref requestOperacion Peticion,
                                              ref responseOperacion Respuesta)
        {
            // True only when a payment ends authorized: AC0000, or AC0001 when recovered by the
            // invoice query. Post ignores the value, so the outcome travels only in
            // Respuesta.resultado.
            bool bolResult = false;

            try
            {
                int RC;
                // The capacity of 4096 is passed to the library as the maximum response length.
                // Every later library call reuses this buffer after clearing it.
                StringBuilder sbLatenteResponseXML = new System.Text.StringBuilder(4096);

                // An amount of exactly "0.00" is a command to restart the library instead of a
                // payment. Other zero spellings such as "00.00" also pass validation but do not
                // match this literal, so they go on as a payment.
                if (Peticion.importe == "0.00")
                {
                    Program.log.Info("Recibida petición con importe '0'. Se procede a reiniciar el contexto de la librería de Redsýs:");

                    // The finalize return code is overwritten without being checked; only the
                    // initialize code decides the reported result.
                    RC = WrapperDllTpvPcLatente.finalize_dll_tpvpc();

                    RC = WrapperDllTpvPcLatente.initialize_dll_tpvpc();

                    if (RC != 0)
                    {
                        // Negative return codes become "DLL" plus four padded digits: RC -2 gives
                        // "DLL0002", and RC -1000 gives "DLL1000". This path never sets bolResult,
                        // so the method returns false even after a successful restart.
                        Common.set_resultado("DLL" + Math.Abs(RC).ToString("D").PadLeft(4, '0'),
                                              TpvPcLatente.get_error_description_fnDllIniTpvpcLatente(RC),
                                              ref Respuesta.resultado);
                    }
                    else
                    {
                        Common.set_resultado("AC0000",
                                             "Librería 'TpvPcLatente' inicializada correctamente.",
                                             ref Respuesta.resultado);
                    }
                }
                else
                {
                    bool bolRestaurarDLL = false;
                    // Captured before any restart, so the timeout query window is centred on when
                    // this operation began.
                    DateTime OpIniTime = DateTime.Now;

                    // StateDLL is 0 only after a successful initialize. It is -9999 before the
                    // first init and after every finalize, and another negative value after a
                    // failed init or a forced restart.
                    if (WrapperDllTpvPcLatente.StateDLL != 0)
                    {
                        bolRestaurarDLL = true;
                        Program.log.Info("Librería 'TpvPcLatente' no se inició correctamente. Se procede a inicializarla antes de lanzar la operación.");
                    }

                    // checkConfig also copies changed settings into the wrapper's cached fields,
                    // which initialize_dll_tpvpc reads. It must therefore run before the restart
                    // below for new values to take effect.
                    if (WrapperDllTpvPcLatente.checkConfig() == RCConfig.OkChanges)
                    {
                        bolRestaurarDLL = true;
                        Program.log.Info("Se han detectado cambios de configuración para la librería 'TpvPCLante'. Se procede a reiniciar su contexto.");
                    }

                    if (bolRestaurarDLL)
                    {
                        //El estado de la DLL no fue correcto, o la configuración ha cambiado recientemente
                        RC = WrapperDllTpvPcLatente.finalize_dll_tpvpc();

                        // The restart's return code is not checked here; the payment call below
                        // runs either way.
                        RC = WrapperDllTpvPcLatente.initialize_dll_tpvpc();
                    }

                    sbLatenteResponseXML.Clear();

                    // Calls the library directly rather than through the wrapper's
                    // fnDllOperPinPad, so the _ini_dll guard there does not apply to this call.
                    RC = TpvPcLatente.fnDllOperPinPad(Peticion.importe,
                                                      Peticion.factura,
                                                      "PAGO",
                                                      sbLatenteResponseXML,
                                                      sbLatenteResponseXML.Capacity);

                    Program.log.Info("Llamada a 'fnDllOperPinPad'=>" +
                                     "\r\n\tRC [" + RC + "]" +
                                     "\r\n\treqImporte [" + Peticion.importe + "]" +
                                     "\r\n\treqFactura [" + Peticion.factura + "]" +
                                     "\r\n\trspRedsys [" + sbLatenteResponseXML + "]");

                    //Rutina de consulta por protocolo de restauración
                    if (RC == -2)
                    {
                        //La petición enviada devolvió un codigo RC indicando que fue superado el tiempo de espera establecido.
                        //Hay que activar el proceso de protocolo de restauración y emitir una consulta por numero de pedido
                        //en un rango de fecha de 5 minutos centrado en el tiempo en que fue realizada
                        string dfFormat = "yyyyMMdd HHmmss";
                        // The window spans ten minutes around OpIniTime. For example, an operation
                        // started at 10:30:00 queries from time 102500 to 103500 in dfFormat.
                        DateTime dtStartTime = OpIniTime.AddMinutes(-5);
                        DateTime dtEndTime = OpIniTime.AddMinutes(5);

                        sbLatenteResponseXML.Clear();

                        Program.log.Warn("Se produjo un error de 'Timeout' accediendo a TPV-PC. Se intentará efectuar una operación de consulta");

                        // Queries payments ("PAGO") for this invoice within the window, asking for
                        // page "0". The first two arguments and the result filter are passed as
                        // null.
                        int RCConsulta = TpvPcLatente.fnDllOperConsulta(null, null, Peticion.factura, dtStartTime.ToString(dfFormat), dtEndTime.ToString(dfFormat), "PAGO", null, "0", sbLatenteResponseXML, sbLatenteResponseXML.Capacity);

                        Program.log.Info("Llamada a 'fnDllOperConsulta'=>" +
                                         "\r\n\tRC [" + RCConsulta + "]" +
                                         "\r\n\treqFactura [" + Peticion.factura + "]" +
                                    "\r\n\tFechaIni [" + dtStartTime.ToString(dfFormat) + "]" +
                                    "\r\n\tFechaFin [" + dtEndTime.ToString(dfFormat) + "]" +
                                         "\r\n\trspRedsys [" + sbLatenteResponseXML + "]");

                        // A failed query reports its own code, for example RCConsulta -3 gives
                        // "DLL0003", described through the PinPad error table.
                        if (RCConsulta != 0)
                        {
                            //La consulta tuvo errores, se devuelve el codigo generado
                            Common.set_resultado("DLL" + Math.Abs(RCConsulta).ToString("D").PadLeft(4, '0'),
                                                 TpvPcLatente.get_error_description_fnDllOperPinpad(RCConsulta),
                                                 ref Respuesta.resultado);

                        }
                        else
                        {
                            //La consulta fue efectuada correctamente
                            //Hay que analizar los resultados de la consulta 
                            //1, Que vengan resultados de la consulta
                            //2, Que se encuentre la operación del pedido consultado
                            //3, Que sea una operación PAGO en estado finalizada. Si es otro tipo de operación o tiene otro estado
                            //   es como si la operación no se hubiera hecho
                            StringReader backresult = new StringReader(sbLatenteResponseXML.ToString());

                            XmlSerializer backresultserializer = new XmlSerializer(typeof(consultas));

                            // A deserialization error here propagates to the outer catch and
                            // becomes ExcepcionInesperada with the exception text.
                            consultas respuesta = (consultas)backresultserializer.Deserialize(backresult);

                            Program.log.Debug(sbLatenteResponseXML.ToString());

                            //Si no se encuentra la operación autorizada, se devuelve el error de 'Timeout'
                            Common.set_resultado("DLL" + Math.Abs(RC).ToString("D").PadLeft(4, '0'),
                                                 TpvPcLatente.get_error_description_fnDllOperPinpad(RC),
                                                 ref Respuesta.resultado);

                            // The timeout code set just above stays unless an operation is found.
                            // numoperaciones is compared as text, so only the exact string "0"
                            // counts as none, and only the single operacion element is inspected.
                            if (respuesta.resultadoConsulta.numoperaciones != "0")
                            {
                                cOperacion oper = respuesta.resultadoConsulta.operacion;

                                Program.log.Debug("Estado [" + oper.estado + "] Resultado [" + oper.resultado + "]");

                                // Only a finished operation (estado "F") whose resultado is
                                // "Autorizada" or "AUTORIZADA" replaces the timeout error. Any
                                // other state leaves the timeout code in place, and the method
                                // returns false.
                                if (oper.estado == "F" && (oper.resultado == "Autorizada" || oper.resultado == "AUTORIZADA"))
                                {
                                    //¡Guau! La operación FUE AUTORIZADA, vamos a dejarla tal cual
                                    Program.log.Debug("LA OPERACIÓN HABÍA SIDO AUTORIZADA");

                                    // respuestaHost is rebuilt from the query data. The same card
                                    // value fills both receipt fields, and tipoPago is fixed to
                                    // "PAGO".
                                    Respuesta.respuestaHost = new ResultadoOperacion();

                                    Respuesta.respuestaHost.caducidad = oper.caducidad;
                                    Respuesta.respuestaHost.codigoRespuesta = oper.codigoRespuesta;
                                    Respuesta.respuestaHost.codrespauto = oper.numAutorizacion;
                                    Respuesta.respuestaHost.comercio = respuesta.resultadoConsulta.comercio;
                                    Respuesta.respuestaHost.estado = oper.estado;
                                    Respuesta.respuestaHost.factura = oper.factura;
                                    Respuesta.respuestaHost.fechaOperacion = oper.fechaOperacion;
                                    Respuesta.respuestaHost.firma = respuesta.resultadoConsulta.firma;
                                    Respuesta.respuestaHost.identificadorRTS = oper.identificadorRTS;
                                    Respuesta.respuestaHost.importe = oper.importe;
                                    Respuesta.respuestaHost.moneda = oper.moneda;
                                    Respuesta.respuestaHost.pedido = oper.pedido;
                                    Respuesta.respuestaHost.resultado = oper.resultado;
                                    Respuesta.respuestaHost.tarjetaClienteRecibo = oper.tarjeta;
                                    Respuesta.respuestaHost.tarjetaComercioRecibo = oper.tarjeta;
                                    Respuesta.respuestaHost.terminal = oper.terminal;
                                    Respuesta.respuestaHost.tipoPago = "PAGO";

                                    // AC0001 marks a payment recovered by the query, distinct from
                                    // the AC0000 of a direct authorization.
                                    Common.set_resultado("AC0001", "Operación autorizada", ref Respuesta.resultado);
                                    bolResult = true; 
                                }

                            }
                        }
                    }
                    else if (RC < 0 && RC != -1 && RC != -3)
                    {
                        //Se ha producido un error que ya está siendo devuelto en el valor de RC y no es susceptible de restauración.
                        //Hay que informar de ello en la respuesta
                        string strDLLError = "DLL" + Math.Abs(RC).ToString("D").PadLeft(4, '0');

                        // RC -2 was handled above, so this branch takes every other negative code
                        // except -1 and -3. The error is only reported; the library is not
                        // restarted and the payment is not repeated.
                        Program.log.Warn(
                            $"La librería 'TpvPcLatente' retornó un error directo que no es susceptible de provocar un reintento, se intenta restaurar el contexto de la librería. Error [{RC}] Descripción [{TpvPcLatente.get_error_description_fnDllOperPinpad(RC)}]");

                        Common.set_resultado(strDLLError,
                                             TpvPcLatente.get_error_description_fnDllOperPinpad(RC),
                                             ref Respuesta.resultado);
                    }
                    else
                    {
                        // Reached for RC -1, -3 and any non-negative RC. It decides whether to
                        // restart the library and repeat the payment once.
                        bool bolRetryOp = false;

                        if (RC == -1 || RC == -3)
                        {
                            //Se ha producido un error que ya está siendo devuelto en el valor de RC y hay que intentar subsanarlo
                            string strDLLError = "DLL" + Math.Abs(RC).ToString("D").PadLeft(4, '0');

                            Program.log.Warn(
                                $"La librería 'TpvPcLatente' retornó un error directo susceptible de provocar un reintento, se intenta restaurar el contexto de la librería. Error [{RC}] Descripción [{TpvPcLatente.get_error_description_fnDllOperPinpad(RC)}]");

                            // The DLL code is recorded now so it remains the answer if the retry
                            // produces no response.
                            bolRetryOp = true;
                            Common.set_resultado(strDLLError,
                                                TpvPcLatente.get_error_description_fnDllOperPinpad(RC),
                                                ref Respuesta.resultado);
                        }
                        else
                        {
                            // With a non-negative RC the buffer holds an XML response. A retry
                            // happens only when that response carries an Error whose codigo
                            // error_can_be_retried accepts.
                            XmlSerializer serializer = new XmlSerializer(typeof(Operaciones));

                            StringReader stringReader = new StringReader(sbLatenteResponseXML.ToString());
                            Operaciones redsysOperResponse = (Operaciones)serializer.Deserialize(stringReader);

                            if (redsysOperResponse.Error != null && TpvPcLatente.error_can_be_retried(redsysOperResponse.Error.codigo))
                            {
                                Program.log.Warn(
                                    $"La librería 'TpvPcLatente' retornó un error susceptible de provocar un reintento, se intenta restaurar el contexto de la librería. Error [{redsysOperResponse.Error.codigo}] Descripción [{redsysOperResponse.Error.descripcion}]");

                                bolRetryOp = true;
                            }
                        }

                        if (bolRetryOp)
                        {
                            // Makes a single retry: finalize, then initialize, then repeat the
                            // payment only if initialize returned 0. If the restart fails, the
                            // buffer keeps whatever the first call wrote, and RC holds the
                            // initialize code.
                            RC = WrapperDllTpvPcLatente.finalize_dll_tpvpc();

                            RC = WrapperDllTpvPcLatente.initialize_dll_tpvpc();

                            if (RC == 0)
                            {
                                Program.log.Info("La librería se restauró correctamente. Se intenta volver a lanzar la transacción...");

                                sbLatenteResponseXML.Clear();

                                RC = TpvPcLatente.fnDllOperPinPad(Peticion.importe,
                                                                  Peticion.factura,
                                                                  "PAGO",
                                                                  sbLatenteResponseXML,
                                                                  sbLatenteResponseXML.Capacity);
                            }
                        }

                        // An empty buffer leaves the result set earlier, such as the DLL code for
                        // -1 or -3. Otherwise the response, possibly from the retry, is mapped to
                        // a result code below.
                        if (sbLatenteResponseXML.Length > 0)
                        {
                            XmlSerializer serializer = new XmlSerializer(typeof(Operaciones));

                            StringReader stringReader = new StringReader(sbLatenteResponseXML.ToString());
                            Operaciones redsysOperResponse = (Operaciones)serializer.Deserialize(stringReader);

                            // These log lines only record which tags are missing; the decision is
                            // made by the chain that follows.
                            if (redsysOperResponse.Error == null)
                            {
                                Program.log.Info("La respuesta no contiene el tag 'Error'");
                            }

                            if (redsysOperResponse.resultadoOperacion == null)
                            {
                                Program.log.Info("La respuesta no contiene el tag 'resultadoOperacion'");
                            }
                            else
                            {
                                Program.log.Info("Estado [" + redsysOperResponse.resultadoOperacion.estado + "] Resultado [" + redsysOperResponse.resultadoOperacion.resultado + "]");
                            }

                            // The checks are ordered. An Error tag wins over any
                            // resultadoOperacion, and its codigo becomes the result code with
                            // mensaje and descripcion joined as the text. After that, estado P, T,
                            // G and A map to alert codes 400 to 403.
                            if (redsysOperResponse.Error != null)
                            {
                                //Hubo error en la operación
                                Common.set_resultado(redsysOperResponse.Error.codigo,
                                                     redsysOperResponse.Error.mensaje + ". " + redsysOperResponse.Error.descripcion,
                                                     ref Respuesta.resultado);
                            }
                            else if (redsysOperResponse.resultadoOperacion.estado == "P")
                            {
                                //Hubo un error en la operación. Operación pendiente de gestión. Protocolo de restauración
                                Respuesta.respuestaHost = redsysOperResponse.resultadoOperacion;

                                // An alert code is "AL" plus the enum's numeric value padded to
                                // four digits, so TransaccionEnProcesoCA (400) gives "AL0400".
                                // respuestaHost keeps the library's own result in each of these
                                // branches.
                                Common.set_resultado("AL" + ErroresAlerta.TransaccionEnProcesoCA.ToString("D").PadLeft(4, '0'),
                                                     Common.get_error_description_Alerta(ErroresAlerta.TransaccionEnProcesoCA),
                                                     ref Respuesta.resultado);
                            }
                            else if (redsysOperResponse.resultadoOperacion.estado == "T")
                            {
                                //Hubo un error en la operación. Fallo técnico en la autorización
                                Respuesta.respuestaHost = redsysOperResponse.resultadoOperacion;

                                Common.set_resultado("AL" + ErroresAlerta.TransaccionFalloTecnicoCA.ToString("D").PadLeft(4, '0'),
                                                     Common.get_error_description_Alerta(ErroresAlerta.TransaccionFalloTecnicoCA),
                                                     ref Respuesta.resultado);
                            }
                            else if (redsysOperResponse.resultadoOperacion.estado == "G")
                            {
                                //Hubo un error en la operación. Autorizacion denegada
                                Respuesta.respuestaHost = redsysOperResponse.resultadoOperacion;

                                Common.set_resultado("AL" + ErroresAlerta.TransaccionDenegadaCA.ToString("D").PadLeft(4, '0'),
                                                     Common.get_error_description_Alerta(ErroresAlerta.TransaccionDenegadaCA),
                                                     ref Respuesta.resultado);
                            }
                            else if (redsysOperResponse.resultadoOperacion.estado == "A")
                            {
                                //Hubo un error en la operación. Transacción anulada
                                Respuesta.respuestaHost = redsysOperResponse.resultadoOperacion;

                                Common.set_resultado("AL" + ErroresAlerta.TransaccionAnuladaCA.ToString("D").PadLeft(4, '0'),
                                                     Common.get_error_description_Alerta(ErroresAlerta.TransaccionAnuladaCA),
                                                     ref Respuesta.resultado);
                            }
                            else if (redsysOperResponse.resultadoOperacion.estado == "F" &&
                                     (redsysOperResponse.resultadoOperacion.resultado != "Autorizada" &&
                                      redsysOperResponse.resultadoOperacion.resultado != "AUTORIZADA"))
                            {
                                //Se hizo la operación y se recibió una respuesta de Redsys, pero no fue autorizada
                                string strDLLError = "DN" + redsysOperResponse.resultadoOperacion.codigoRespuesta.PadLeft(4, '0');

                                Respuesta.respuestaHost = redsysOperResponse.resultadoOperacion;

                                // A finished but not authorized operation reports "DN" plus
                                // codigoRespuesta padded to four characters, so "51" gives
                                // "DN0051". The description comes from the Redsys response-code
                                // table.
                                Common.set_resultado(strDLLError,
                                                     TpvPcLatente.get_error_description_codigoRespuestaRedsys(redsysOperResponse.resultadoOperacion.codigoRespuesta),
                                                     ref Respuesta.resultado);
                            }
                            else
                            {
                                // Reached for estado "F" with an authorized result and for any
                                // estado not tested above. Only this path reports AC0000 and
                                // returns true.
                                Respuesta.respuestaHost = redsysOperResponse.resultadoOperacion;
                                Common.set_resultado("AC0000",
                                                     "Operación autorizada",
                                                     ref Respuesta.resultado);
                                bolResult = true;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, including XML deserialization failures, is reported as
                // ExcepcionInesperada with the full exception text, replacing any code set
                // earlier.
                Common.set_resultado(ErroresAlerta.ExcepcionInesperada, ex.ToString(), ref Respuesta.resultado);
            }


            return bolResult;
        }

        /// <summary>
        /// Each request starts from Success with a fresh Resultado. At most one payment proceeds at
        /// a time, and the reply is always built from Respuesta, whatever happened.
        /// </summary>
        public HttpResponseMessage Post(HttpRequestMessage PeticionVenta)
        {
            bool bMutexTaken = false;
            requestOperacion Peticion = null;

            responseOperacion Respuesta = new responseOperacion();
            // Resultado must exist before set_resultado writes into it by reference.
            Respuesta.resultado = new Resultado();

            HttpResponseMessage response = new HttpResponseMessage();

            Common.set_resultado(ErroresAlerta.Success, String.Empty, ref Respuesta.resultado);

            try
            {
                // Waits up to one second for the mutex. If a payment or the periodic library check
                // still holds it, the request is answered with OperacionEnCurso without reading
                // the body.
                if (mut.WaitOne( 1000 ) == false)
                {
                    Program.log.Info("=>Recibida petición de aplicación cliente");
                    Program.log.Warn("No se puede procesar la operación al existir ya una operación en curso.");

                    Common.set_resultado(ErroresAlerta.OperacionEnCurso, string.Empty, ref Respuesta.resultado);                    
                }
                else
                {
                    // Records ownership so the finally block releases the mutex only when this
                    // thread acquired it; releasing a Mutex the thread does not own throws.
                    bMutexTaken = true;

                    // Blocks on the asynchronous read. The raw XML body is logged and then handed
                    // to validation.
                    string RequestContent = PeticionVenta.Content.ReadAsStringAsync().Result;

                    Program.log.Info("=>Recibida petición de aplicación cliente");
                    Program.log.Info("\r\n" + RequestContent);

                    if (ValidarPeticion(ref RequestContent, ref Peticion, ref Respuesta))
                    {
                        // The Redsys step runs only when validation and the preceding step both
                        // return true.
                        if (EnviarPeticionPagoQualatro(ref Peticion, ref Respuesta))
                        {
                            EnviarPeticionPagoRedsys(ref Peticion, ref Respuesta);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception here, such as a failed body read, overwrites whatever result was
                // set with ExcepcionRecepcionPeticion.
                Common.set_resultado(ErroresAlerta.ExcepcionRecepcionPeticion, ex.Message, ref Respuesta.resultado);
            }
            finally
            {
                if (bMutexTaken)
                {
                    // Released in finally so an exception during processing cannot leave the mutex
                    // held and block every later request and the periodic check.
                    mut.ReleaseMutex();
                }
            }

            Program.log.Info("<=Respuesta enviada a aplicación cliente");
            Program.log.Info("\r\n" + Common.stringify(ref Respuesta));

            // The HTTP status stays at the HttpResponseMessage default of 200 OK; the outcome
            // travels only in the serialized result.
            response.Content = new StringContent(Common.stringify(ref Respuesta));
            return response;
        }
    }
}
