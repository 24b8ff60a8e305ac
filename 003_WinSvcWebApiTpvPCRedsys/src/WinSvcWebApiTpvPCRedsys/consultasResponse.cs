/*
 * Data shapes for a query result. consultas wraps a ResultadoConsulta and a version.
 * ResultadoConsulta holds one cOperacion plus paging counts, merchant, timestamp and signature.
 */
namespace WinSvcWebApiTpvPCRedsys
{
	/// <summary>
	/// Every member is a string, so no value is parsed or range-checked by this type.
	/// </summary>
	public class cOperacion
	{
        public string tipoOper { get; set; }
        public string tarjeta { get; set; }
        public string caducidad { get; set; }
        public string importe { get; set; }
        public string moneda { get; set; }
        public string terminal { get; set; }
        public string pedido { get; set; }
        public string identificadorRTS { get; set; }
        public string identificadorRTSBase { get; set; }
        public string fechaOperacion { get; set; }
        public string factura { get; set; }
        public string estado { get; set; }
        public string resultado { get; set; }
        public string codigoRespuesta { get; set; }
        public string numAutorizacion { get; set; }
    }
	
	public class ResultadoConsulta
	{
        public cOperacion operacion { get; set; }
        /// <summary>
        /// Counts and page numbers stay text and are never converted to numbers here.
        /// </summary>
        public string numoperaciones { get; set; }
        public string numpagina { get; set; }
        public string totalpaginas { get; set; }
        public string comercio { get; set; }
        public string timestamp { get; set; }
        public string firma { get; set; }
    }

    public class consultas
    {
        public ResultadoConsulta resultadoConsulta { get; set; }
        public string version { get; set; }
    }

}
