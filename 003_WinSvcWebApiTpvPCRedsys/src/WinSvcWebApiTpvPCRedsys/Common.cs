/*
 * Builds the resultado block of responses and turns a whole response into XML text. One
 * set_resultado overload turns an ErroresAlerta value into an "AL" code plus a Spanish text from
 * get_error_description_Alerta. The other stores a given code and text unchanged. stringify
 * serializes a responseOperacion without namespace declarations through Utf8StringWriter, so the
 * resulting text declares utf-8.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using EncodingHelper;

namespace WinSvcWebApiTpvPCRedsys
{
    class Common
    {
        public static string get_error_description_Alerta(ErroresAlerta ErrorCode)
        {
            // The table is rebuilt on every call. Any ErroresAlerta value not added here gets the
            // generic fallback text below.
            Dictionary<ErroresAlerta, string> _descriptions = new Dictionary<ErroresAlerta, string>();
            _descriptions.Add(ErroresAlerta.Success, "Operación finalizada correctamente.");
            _descriptions.Add(ErroresAlerta.ExcepcionInesperada, "Se ha producido una excepción inesperada.");
            _descriptions.Add(ErroresAlerta.OperacionEnCurso, "Ya existe una operación en curso.");
            _descriptions.Add(ErroresAlerta.ExcepcionRecepcionPeticion, "Se ha producido una excepción inesperada en la recepción de la petición.");
            _descriptions.Add(ErroresAlerta.ExcepcionValidacionPeticion, "Se ha producido una excepción inesperada en la validación de la petición.");
            _descriptions.Add(ErroresAlerta.PeticionNoValida, "Petición recibida no es válida.");
            _descriptions.Add(ErroresAlerta.ErrorComunicacionesQualatro, "Se ha producido un error de comunicaciones con el servicio de Kutxabank.");
            _descriptions.Add(ErroresAlerta.DenegadaQualatro, "Kutxabank ha denegado la petición de pago.");
            _descriptions.Add(ErroresAlerta.TransaccionEnProcesoCA, "El centro autorizador notifica que la operación se encuentra en proceso de resolución.");
            _descriptions.Add(ErroresAlerta.TransaccionFalloTecnicoCA, "Se ha producido un fallo técnico en el centro autorizador.");
            _descriptions.Add(ErroresAlerta.TransaccionDenegadaCA, "El centro autorizador notifica que la operación ha sido denegada.");
            _descriptions.Add(ErroresAlerta.TransaccionAnuladaCA, "El centro autorizador notifica que la operación ha sido anulada.");

            string description = string.Empty;
            if (!_descriptions.TryGetValue(ErrorCode, out description))
            {
                description = "No hay descripción asociada a este error";
            }

            return description;
        }

        public static void set_resultado( ErroresAlerta NumError, string InfoExtra, ref Resultado RC)
        {

            // The code is "AL" plus the enum number padded to four digits. A value of 7 gives "7",
            // then "0007", so "AL0007". Numbers over 9999 keep all their digits.
            RC.codigoRespuesta = "AL" + ((int)NumError).ToString("D").PadLeft(4, '0');
            // Extra info, when present, follows the standard description after one space.
            if (string.IsNullOrEmpty(InfoExtra) == true)
            {
                RC.descripcion = get_error_description_Alerta(NumError);
            }
            else
            {
                RC.descripcion = get_error_description_Alerta(NumError) + " " + InfoExtra;
            }
        }

        /// <summary>
        /// Stores code and text verbatim; TestCnxRedsysController passes "OK" and "KO" here.
        /// </summary>
        public static void set_resultado(string CodError, string Descripcion, ref Resultado RC)
        {

            RC.codigoRespuesta = CodError;
            RC.descripcion = Descripcion;
        }

        public static String stringify(ref responseOperacion Respuesta)
        {
            // A namespace set holding only the empty name stops XmlSerializer from adding its
            // default xsi and xsd declarations to the root element.
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces(new[] { System.Xml.XmlQualifiedName.Empty });

            string result = string.Empty;
            XmlSerializer serializer
              = new XmlSerializer(Respuesta.GetType());
            // Utf8StringWriter makes the XML declaration read utf-8 instead of the utf-16 a plain
            // StringWriter reports.
            using (Utf8StringWriter writer = new Utf8StringWriter())
            {
                serializer.Serialize(writer, Respuesta, ns);
                result = writer.ToString();
            }

            return result;
        }

    }
}
