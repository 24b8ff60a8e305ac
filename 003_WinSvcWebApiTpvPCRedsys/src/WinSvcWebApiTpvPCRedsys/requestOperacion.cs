/*
 * XML request body deserialized by TestCnxRedsysController, which validates and uses its url.
 */
using System.ComponentModel;

namespace WinSvcWebApiTpvPCRedsys
{
    public class requestOperacion
    {
        [DefaultValue("")]
        public string importe { get; set; }
        [DefaultValue("")]
        public string factura { get; set; }
        [DefaultValue("")]
        public string url { get; set; }
    }
}
