/*
 * Holds an optional Error and ResultadoOperacion with a version string. DefaultValue(null) marks
 * each as absent by default.
 */
using System.ComponentModel;

namespace WinSvcWebApiTpvPCRedsys
{
    public class Operaciones
	{
        [DefaultValue(null)]
        public Error Error { get; set; }
        [DefaultValue(null)]
        public ResultadoOperacion resultadoOperacion { get; set; }
        [DefaultValue(null)]
        public string version { get; set; }

    }
}
