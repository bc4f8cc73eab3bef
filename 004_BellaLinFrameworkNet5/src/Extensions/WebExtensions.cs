/*
 * CloneAsync builds a separate HttpRequestMessage with the same method, URI, version, options and
 * headers. The body is read fully into a memory stream, so the clone gets its own content object
 * instead of sharing the original's. The method has to be awaited, because the content is copied
 * asynchronously.
 */
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;

namespace BellaLin.Framework.Net5.Extensions
{
    public static class WebExtensions
    {
        public static async Task<HttpRequestMessage> CloneAsync(this HttpRequestMessage req)
        {
            var clone = new HttpRequestMessage(req.Method, req.RequestUri);
            var ms = new MemoryStream();
            if (req.Content != null)
            {
                await req.Content.CopyToAsync(ms).ConfigureAwait(false);
                // Rewinds the buffer so the new StreamContent is read from its start.
                ms.Position = 0;
                clone.Content = new StreamContent(ms);
                if (req.Content.Headers != null)
                {
                    foreach (var h in req.Content.Headers)
                    {
                        // Content headers are added with validation, unlike the request headers
                        // below.
                        clone.Content.Headers.Add(h.Key, h.Value);
                    }
                }
            }

            clone.Version = req.Version;

            foreach (var option in req.Options)
            {
                // Options are copied under object-typed keys with the same names.
                clone.Options.Set(new HttpRequestOptionsKey<object>(option.Key), option.Value);
            }

            foreach (var h in req.Headers)
            {
                // Request headers are copied without format checks, so any header value that is
                // already on the request is kept.
                clone.Headers.TryAddWithoutValidation(h.Key, h.Value);
            }

            return clone;
        }
    }
}
