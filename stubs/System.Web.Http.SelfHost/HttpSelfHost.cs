// Stand-in for System.Web.Http.SelfHost (package Microsoft.AspNet.WebApi.SelfHost, not served here):
// only the members the service calls. An HttpListener takes each request and hands it to the
// real Web API HttpServer (Microsoft.AspNet.WebApi.Core) that this server derives from.
using System.IO;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;

namespace System.Web.Http.SelfHost
{
    public class HttpSelfHostConfiguration : HttpConfiguration
    {
        public HttpSelfHostConfiguration(string baseAddress)
        {
            BaseAddress = new Uri(baseAddress);
        }

        public Uri BaseAddress { get; private set; }
    }

    public class HttpSelfHostServer : HttpServer
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly HttpMessageInvoker _invoker;

        public HttpSelfHostServer(HttpSelfHostConfiguration configuration) : base(configuration)
        {
            _listener.Prefixes.Add(configuration.BaseAddress.GetLeftPart(UriPartial.Path).TrimEnd('/') + "/");
            _invoker = new HttpMessageInvoker(this, false);
        }

        public Task OpenAsync()
        {
            _listener.Start();
            Task.Run(Listen);
            return Task.FromResult(true);
        }

        public Task CloseAsync()
        {
            _listener.Close();
            return Task.FromResult(true);
        }

        private async Task Listen()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = await _listener.GetContextAsync();
                }
                catch (Exception)
                {
                    return;
                }
                var handling = Task.Run(() => Handle(context));
            }
        }

        private async Task Handle(HttpListenerContext context)
        {
            try
            {
                var body = new MemoryStream();
                context.Request.InputStream.CopyTo(body);
                body.Position = 0;
                var request = new HttpRequestMessage(new HttpMethod(context.Request.HttpMethod), context.Request.Url);
                request.Content = new StreamContent(body);
                foreach (string name in context.Request.Headers)
                {
                    string[] values = context.Request.Headers.GetValues(name);
                    if (!request.Headers.TryAddWithoutValidation(name, values))
                        request.Content.Headers.TryAddWithoutValidation(name, values);
                }

                using (HttpResponseMessage response = await _invoker.SendAsync(request, CancellationToken.None))
                {
                    context.Response.StatusCode = (int)response.StatusCode;
                    // Only the response headers and the Content-Type are copied here, so other
                    // content headers never reach the client, unlike the real self host, which
                    // also sends the content headers.
                    foreach (var header in response.Headers)
                        context.Response.AddHeader(header.Key, string.Join(",", header.Value));
                    byte[] data = new byte[0];
                    if (response.Content != null)
                    {
                        data = await response.Content.ReadAsByteArrayAsync();
                        if (response.Content.Headers.ContentType != null)
                            context.Response.ContentType = response.Content.Headers.ContentType.ToString();
                    }
                    context.Response.ContentLength64 = data.Length;
                    context.Response.OutputStream.Write(data, 0, data.Length);
                }
            }
            catch (Exception)
            {
                context.Response.StatusCode = 500;
            }
            context.Response.Close();
        }
    }
}
