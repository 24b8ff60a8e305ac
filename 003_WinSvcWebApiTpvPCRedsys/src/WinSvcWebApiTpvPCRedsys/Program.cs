/*
 * Entry point: runs HttpApiTpvPCRedsys under the Service Control Manager and exposes one shared
 * log4net logger, configured from the application configuration by the assembly attribute.
 */
using System.ServiceProcess;
using System.Reflection;
using log4net;

[assembly: log4net.Config.XmlConfigurator]

namespace WinSvcWebApiTpvPCRedsys
{
    static class Program
    {
        public static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        static void Main()
        {
            ServiceBase[] ServicesToRun;
            ServicesToRun = new ServiceBase[]
            {
                new HttpApiTpvPCRedsys()
            };
            ServiceBase.Run(ServicesToRun);
        }
    }
}
