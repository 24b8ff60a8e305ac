using System;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Cors;
using System.Web.Http.Cors;

namespace WinSvcWebApiTpvPCRedsys
{
    /// <summary>
    /// Política CORS del servicio: sólo los orígenes del parámetro 'OrigenesCors' (separados por comas)
    /// pueden llamarlo desde un navegador. Sin orígenes, ninguno.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method, AllowMultiple = false)]
    public class EnableCorsOrigenesAttribute : Attribute, ICorsPolicyProvider
    {
        public Task<CorsPolicy> GetCorsPolicyAsync(HttpRequestMessage request, CancellationToken cancellationToken)
        {
            CorsPolicy policy = new CorsPolicy { AllowAnyHeader = true, AllowAnyMethod = true };
            foreach (string origen in Properties.Settings.Default.OrigenesCors.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                policy.Origins.Add(origen.Trim());
            }
            return Task.FromResult(policy);
        }
    }
}
