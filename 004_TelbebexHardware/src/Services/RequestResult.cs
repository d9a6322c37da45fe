/*
 * Holds one HTTP reply as its status code, a formatted description line and the body text.
 */
using System.Net;

namespace Telbebex.Hardware.Services
{
    public class RequestResult
    {
        public RequestResult()
        {
        }

        public HttpStatusCode StatusCode { get; set; }

        public string StatusDescription { get; set; }

        public string Content { get; set; }
    }
}
