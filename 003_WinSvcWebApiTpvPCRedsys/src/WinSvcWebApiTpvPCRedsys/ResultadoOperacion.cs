/*
 * Payment result returned under responseOperacion.respuestaHost. Most members are strings, plus
 * one nested Literales object. The class does no conversion or validation, so whatever fills it
 * decides every format. Without XmlElement attributes, each XML element is named exactly like its
 * property.
 */
using System.ComponentModel;

namespace WinSvcWebApiTpvPCRedsys
{
    public class ResultadoOperacion
	{
        public string tipoPago { get; set; }

        public string importe { get; set; }

        public string moneda { get; set; }

        public string tarjetaComercioRecibo { get; set; }

        public string tarjetaClienteRecibo { get; set; }

		public string marcaTarjeta { get; set; }
        public string paisTarjeta { get; set; }

        /// <summary>
        /// With DefaultValue(""), XmlSerializer omits caducidad when it is empty. A null value is
        /// omitted as well. On reading, a missing element leaves the property null, not "".
        /// </summary>
        [DefaultValue("")]
        public string caducidad { get; set; }

        public string comercio { get; set; }
        
        public string terminal { get; set; }

        public string pedido { get; set; }

        public string tipoTasaAplicada { get; set; }
        
        public string identificadorRTS { get; set; }
        
        public string factura { get; set; }

        public string fechaOperacion { get; set; }

        public string titularTarjeta { get; set; }

        public string estado { get; set; }

        /// <summary>
        /// Same rule as caducidad: an empty resultado is not written to the XML output.
        /// </summary>
        [DefaultValue("")]
        public string resultado { get; set; }

        public string codigoRespuesta { get; set; }

        /// <summary>
        /// Written as a nested Literales element carrying its own two string members.
        /// </summary>
        public Literales Literales { get; set; }

        public string firma { get; set; }

        public string operacionemv { get; set; }

		public string conttrans { get; set; }
		public string sectarjeta { get; set; }
		public string idapp { get; set; }
		public string etiquetaApp { get; set; }

		public string codrespauto { get; set; }
		public string resverificacion { get; set; }
		public string autenticadoPorPin { get; set; }

		public string operContactLess { get; set; }

        public string ReciboSoloCliente { get; set; }

        /// <summary>
        /// These Val-prefixed properties appear in XML and JSON under exactly these names, for
        /// example an element named Val9F26.
        /// </summary>
        public string Val5F20 { get; set; }
        public string Val5F25 { get; set; }
        public string Val5F2A { get; set; }
        public string Val82 { get; set; }
        public string Val9A { get; set; }
        public string Val9C { get; set; }
        public string Val9F10 { get; set; }
        public string Val9F1A { get; set; }
        public string Val9F17 { get; set; }
        public string Val9F26 { get; set; }
        public string Val9F27 { get; set; }
        public string Val9F33 { get; set; }
        public string Val9F40 { get; set; }
        public string Val9F34 { get; set; }
        public string Val9F37 { get; set; }

    }
}
