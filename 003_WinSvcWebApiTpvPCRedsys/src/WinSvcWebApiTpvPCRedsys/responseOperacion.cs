/*
 * Response shapes: responseOperacion carries a Resultado code and description plus an optional
 * ResultadoOperacion.
 */
namespace WinSvcWebApiTpvPCRedsys
{
	public class Resultado
    {
        public string codigoRespuesta { get; set; }

        public string descripcion { get; set; }
    }

    public class responseOperacion
    {
        /// <summary>
        /// A field rather than a property, so it can be passed by ref to Common.set_resultado.
        /// </summary>
        public Resultado resultado;
        public ResultadoOperacion respuestaHost { get; set; }

    }

    public class Error
    {
        public string codigo { get; set; }
        
        public string mensaje { get; set; }
        
        public string descripcion { get; set; }

    }

    public class Literales
    {
        public string literal { get; set; }

        public string autenticadoPorPin { get; set; }

    }

}
