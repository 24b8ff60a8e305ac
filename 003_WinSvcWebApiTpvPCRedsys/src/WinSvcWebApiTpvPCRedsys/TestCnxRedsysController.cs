/*
 * Web API endpoint that tests whether an outbound HTTP destination is reachable. Post reads an XML
 * requestOperacion, and ValidarPeticion checks its url against a host allow-list taken from the
 * DestinosTestCnx setting. Only then is an HTTP request with a 15-second timeout made to that url.
 * The outcome is recorded as an "OK" or "KO" code and text in responseOperacion.resultado. The
 * whole response is returned as XML from Common.stringify, with the HTTP status left at its
 * default.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Web.Http;
using System.Xml.Serialization;
using System.IO;
using System.Web.Http.Cors;

namespace WinSvcWebApiTpvPCRedsys
{
    [EnableCorsOrigenes]
    public class TestCnxRedsysController : ApiController
    {

        /// <summary>
        /// Returns true only when every check passes. On failure it leaves a KO result describing
        /// the first failed check, and Peticion keeps whatever was deserialized.
        /// </summary>
        private bool ValidarPeticion(ref string RequestContent, ref requestOperacion Peticion, ref responseOperacion Respuesta)
        {
            bool valid = false;
            try
            {
                string strMsgError = string.Empty;
                Uri destino = null;

                // Deserialize throws InvalidOperationException for malformed XML or an unexpected
                // root element; that case is caught below.
                XmlSerializer serializer = new XmlSerializer(typeof(requestOperacion));
                StringReader reader = new StringReader(RequestContent);
                Peticion = (requestOperacion)serializer.Deserialize(reader);

				if (string.IsNullOrEmpty(Peticion.url) == true)
				{
					strMsgError = "Falta el parámetro obligatorio 'url'.";
					Common.set_resultado("KO", strMsgError, ref Respuesta.resultado);
					Program.log.Warn("Petición no válida. " + strMsgError);
				}
				else if (!Uri.TryCreate(Peticion.url, UriKind.Absolute, out destino)
					|| (destino.Scheme != Uri.UriSchemeHttp && destino.Scheme != Uri.UriSchemeHttps))
				{
					strMsgError = "El parámetro 'url' no es una dirección http o https válida.";
					Common.set_resultado("KO", strMsgError, ref Respuesta.resultado);
					Program.log.Warn("Petición no válida. " + strMsgError);
				}
				else if (!Array.Exists(Properties.Settings.Default.DestinosTestCnx.Split(','),
					destino_permitido => string.Equals(destino_permitido.Trim(), destino.Host, StringComparison.OrdinalIgnoreCase)))
				{
					strMsgError = "El destino '" + destino.Host + "' del parámetro 'url' no está en 'DestinosTestCnx'.";
					Common.set_resultado("KO", strMsgError, ref Respuesta.resultado);
					Program.log.Warn("Petición no válida. " + strMsgError);
				}
				else
                {
                    Program.log.Info("Petición correcta");
                    valid = true;
                }
            }
            catch (InvalidOperationException errIOE)
            {
                Common.set_resultado("KO", "Se ha producido una excepción validando la petición. " + errIOE.Message, ref Respuesta.resultado);
            }
            catch (Exception ex)
            {
                Common.set_resultado("KO", "Se ha producido una excepción validando la petición. " + ex.Message, ref Respuesta.resultado);
            }
            return valid;
        }

        /// <summary>
        /// The KO preset below is overwritten by whichever step decides the outcome. The method
        /// always returns a response message carrying XML.
        /// </summary>
        public HttpResponseMessage Post(HttpRequestMessage PeticionTest)
        {            
            requestOperacion requestTest = null;
            responseOperacion respuesta = new responseOperacion();
            respuesta.resultado = new Resultado();
            HttpResponseMessage rspMessage = new HttpResponseMessage();

            Common.set_resultado("KO", "Destino no configurado", ref respuesta.resultado);

            try
            {
                // Blocks on reading the request body before any validation.
                string requestContent = PeticionTest.Content.ReadAsStringAsync().Result;
                Program.log.Info("=>Recibida petición de test de aplicación cliente.");
                Program.log.Info("\r\n" + requestContent);
             
                if (ValidarPeticion(ref requestContent, ref requestTest, ref respuesta) == true)
                {
                    // Validation guarantees an http or https url here. The 15000 ms timeout limits
                    // GetResponse to 15 seconds.
                    var request = WebRequest.Create(requestTest.url);
                    request.Timeout = 15000;

                    try
                    {
                        // Any response received counts as success. For HTTP, a 4xx or 5xx status
                        // makes GetResponse throw a WebException, which is reported as KO.
                        var response = request.GetResponse();
                        Common.set_resultado("OK", "Conexión satisfactoria contra destino '" + requestTest.url + "'.", ref respuesta.resultado);
                        // Closing the response releases the underlying connection.
                        response.Close();
                    }
                    catch (Exception ex)
                    {
                        Common.set_resultado("KO", "No se pudo conectar contra destino '" + requestTest.url + "'. " + ex.Message, ref respuesta.resultado);
                    }
                }

            }
            catch (Exception ex)
            {
                Common.set_resultado("KO", "Excepción efectuando operación de test. " + ex.Message, ref respuesta.resultado);
            }

            Program.log.Info("<=Respuesta de test enviada a aplicación cliente.");
            // The response is serialized twice, once for the log and once for the body, with
            // identical content.
            Program.log.Info("\r\n" + Common.stringify(ref respuesta));
            // StringContent sends the XML as text/plain with UTF-8 encoding, matching the utf-8
            // declaration that stringify writes.
            rspMessage.Content = new StringContent(Common.stringify(ref respuesta)); 

            return rspMessage;
        }
    }

}
