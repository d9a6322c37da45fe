/*
 * Sends HTTP requests to a fixed licensing service, either a POST to an expiration-date endpoint
 * or a GET ping, and returns status code, description and body as a RequestResult. Each call
 * builds a fresh HttpWebRequest in OpenConnection and writes an optional body in SendRequest. The
 * reply is then read synchronously in ReadResponse, or asynchronously in GetResponseCallback,
 * which raises ClubRequestCompleted. A static semaphore shared by all instances makes each call
 * wait until the previous one has released it. Send and Ping catch exceptions instead of passing
 * them on, and network errors are mapped into result fields.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;

namespace Telbebex.Hardware.Services
{
    public class RegisterProxyClient : IDisposable
    {
        #region Delegates

        public delegate void ClubRequestCompletedEventHandler(object sender, ClubRequestCompletedEventArgs e);

        #endregion

        #region Event handling

        /// <summary>
        /// Carries the result of an asynchronous Send; Exception stays null unless a WebException
        /// occurred or reading its error body failed.
        /// </summary>
        public class ClubRequestCompletedEventArgs
        {
            public ClubRequestCompletedEventArgs()
            {
                Exception = null;
            }

            public RequestResult RequestResult { get; set; }

            public Exception Exception { get; set; }
        }

        #endregion

        #region Fields

        private const string BASEURL = "https://licensing.example/";

        #endregion

        #region Callback class

        /// <summary>
        /// Per-request read state: a 1024-byte buffer, a UTF-8 decoder and accumulated text.
        /// </summary>
        public class RequestState
        {
            private const int BufferSize = 1024;

            public RequestState()
            {
                StreamDecode = Encoding.UTF8.GetDecoder();
                BufferRead = new byte[BufferSize];
                RequestData = new StringBuilder(string.Empty);
                Request = null;
                ResponseStream = null;
            }

            public StringBuilder RequestData;

            public byte[] BufferRead;

            public WebRequest Request;

            public Stream ResponseStream;

            public Decoder StreamDecode;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Sent as Send's query string; values are URI-escaped, keys are not.
        /// </summary>
        public IDictionary<string, string> QueryParameters { get; set; }
        /// <summary>
        /// Body for Send; null sends none. It is reset to null after an asynchronous reply, but
        /// only when a handler is subscribed.
        /// </summary>
        public byte[] PostByteArray { get; set; }

        /// <summary>
        /// Set to true in the constructor and not changed elsewhere, so SendRequest swallows
        /// request-stream failures.
        /// </summary>
        private bool SuppressErrors { get; set; }

        private Uri RequestUri { get; set; }

        private HttpWebRequest Request { get; set; }

        private Stream DataStream { get; set; }

        /// <summary>
        /// Static, so one instance is shared by every client. Each call waits on the current
        /// semaphore, then replaces it with one created with no free slot and a maximum of one. The
        /// reply path releases that one.
        /// </summary>
        private static Semaphore Semaphore { get; set; }
        #endregion

        #region LOW-Level Transaction methods

        /// <summary>
        /// Endpoints start with '/', so they replace any path in the base address. A '?' is always
        /// appended, leaving a bare '?' when there are no parameters.
        /// </summary>
        private void OpenConnection(string endPoint, string method,
            IDictionary<string, string> pars = null)
        {
            // Passed by ref, so a null dictionary is replaced with an empty one.
            string parameters = PrepareParameters(ref pars);

            RequestUri = new Uri(new Uri(BASEURL), endPoint);
            Request = (HttpWebRequest)WebRequest.Create(RequestUri + "?" + parameters);
            Request.Method = method.ToUpper();
            Request.KeepAlive = false;
        }

        private string PrepareParameters(ref IDictionary<string, string> pars)
        {
            string result = string.Empty;
            if (pars == null)
                pars = new Dictionary<string, string>();

            if (pars.Count > 0)
            {
                // For {a: "x y", b: "1"} the result is "a=x%20y&b=1" once the trailing '&' is
                // trimmed; the order follows dictionary enumeration.
                foreach (KeyValuePair<string, string> pair in pars)
                    result += pair.Key + "=" + Uri.EscapeDataString(pair.Value) + "&";
                result = result.TrimEnd('&');
            }

            return result;
        }

        private void SendRequest(string contentType, string accept = "", byte[] postbytearray = null)
        {
            if (contentType != string.Empty)
                Request.ContentType = contentType;

            if (accept != string.Empty)
                Request.Accept = accept;

            Request.Timeout = 5000; // 5 seconds

            if (postbytearray != null)
            {
                // Must be set before the request stream is opened; it overrides the zero set by
                // Send.
                Request.ContentLength = postbytearray.Length;
                try
                {
                    DataStream = Request.GetRequestStream();
                    DataStream.Write(postbytearray, 0, postbytearray.Length);
                    DataStream.Close();
                }

                catch (WebException)
                {
                    if (!SuppressErrors)
                        throw;
                }

                catch (Exception)
                {
                    if (!SuppressErrors)
                        throw;
                }
            }
        }

        /// <summary>
        /// Starts as a 500 "Internal Server Error" result, so failures that match no branch below
        /// return that default.
        /// </summary>
        private RequestResult ReadResponse(Encoding encoding)
        {
            RequestResult result = new RequestResult
            {
                StatusCode = HttpStatusCode.InternalServerError,
                Content = "Internal Server Error",
                StatusDescription = string.Empty
            };

            try
            {
                using (HttpWebResponse response = Request.GetResponse() as HttpWebResponse)
                {
                    HttpWebResponse webresponse = response;
                    using (StreamReader reader = new StreamReader(response.GetResponseStream()))
                    {
                        reader.Peek();
                        result.StatusCode = webresponse.StatusCode;
                        result.StatusDescription = "Status Description = " + webresponse.StatusDescription + "\n\r";
                        result.Content = reader.ReadToEnd();
                    }
                }
            }

            catch (WebException e)
            {
                // Protocol errors still carry the server's response, so its status and body are
                // reported as with a success.
                if (e.Status == WebExceptionStatus.ProtocolError)
                {
                    using (WebResponse resp = e.Response)
                    {
                        HttpWebResponse webresponse = (HttpWebResponse)resp;
                        try
                        {
                            using (StreamReader reader = new StreamReader(resp.GetResponseStream()))
                            {
                                result.StatusCode = webresponse.StatusCode;
                                result.StatusDescription = "Status Description = " + webresponse.StatusDescription + "\n\r";
                                result.Content = reader.ReadToEnd();
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }

                // These failures have no response and are reported as 400 with the exception text;
                // timeouts and other statuses keep the 500 default.
                if (e.Status == WebExceptionStatus.NameResolutionFailure ||
                    e.Status == WebExceptionStatus.TrustFailure ||
                    e.Status == WebExceptionStatus.ConnectFailure)
                {
                    result.StatusCode = HttpStatusCode.BadRequest;
                    result.StatusDescription = "Status Description = " + e.ToString() + "\n\r";
                }
            }

            // Frees the slot so the next Send or Ping can pass WaitOne. Exceptions other than
            // WebException skip this line and are released by the caller's catch block instead.
            Semaphore.Release();
            return result;
        }

        /// <summary>
        /// Subtracting 4 leaves room for " ...": with length 10, a value of six or more characters
        /// becomes its first six plus " ...", and shorter values are returned unchanged.
        /// </summary>
        private string TruncateString(string value, int length)
        {
            length = length - 4;
            if (length > value.Length)
                return value;
            return value.Substring(0, length) + " ...";
        }
        #endregion

        #region Constructor

        public RegisterProxyClient()
        {
            PostByteArray = null;
            SuppressErrors = true;
        }

        #endregion

        #region Sending interface methods

        /// <summary>
        /// Returns at once; the reply arrives only through ClubRequestCompleted.
        /// </summary>
        public void SendAsync(string cryptedstring)
        {
            Send(cryptedstring, async: true);
        }

        /// <summary>
        /// On the synchronous path it returns the mapped reply. On the asynchronous path, or after
        /// a caught exception, it returns an empty RequestResult whose StatusCode is the enum
        /// default 0.
        /// </summary>
        public RequestResult Send(string cryptedstring = "", bool async = false)
        {
            RequestResult normal = new RequestResult();

            // The first call finds no semaphore and proceeds; later calls block, with no timeout,
            // until the previous reply has released it.
            if (Semaphore != null)
                Semaphore.WaitOne();
            Semaphore = new Semaphore(0, 1);

            try
            {
                OpenConnection("/RegisterProxyService/GetExpirationDate", "POST", QueryParameters);
                // Zero covers the case with no body; SendRequest overwrites it when PostByteArray
                // is set.
                Request.ContentLength = 0;
                SendRequest("application/xml", "application/xml", PostByteArray);

                if (async && Request != null)
                    Request.BeginGetResponse(GetResponseCallback, Request);
                else
                {
                    normal = ReadResponse(Encoding.UTF8);
                }
            }

            catch (Exception)
            {
                // Releases only on failure, since on success ReadResponse or GetResponseCallback
                // does it.
                if (Semaphore != null)
                    Semaphore.Release();
            }

            return normal;
        }

        public RequestResult Ping()
        {
            RequestResult result = new RequestResult();

            if (Semaphore != null)
                Semaphore.WaitOne();
            Semaphore = new Semaphore(0, 1);

            try
            {
                // Ping passes no parameters, so its URL ends with a bare '?'.
                OpenConnection("/RegisterProxyService/Ping", "GET");
                Request.ContentLength = 0;
                SendRequest("application/xml", string.Empty);
                result = ReadResponse(Encoding.UTF8);
            }

            catch (Exception)
            {
                if (Semaphore != null)
                    Semaphore.Release();
            }

            return result;
        }

        /// <summary>
        /// Completion callback for BeginGetResponse: it maps the reply like ReadResponse, but also
        /// records exceptions in the event arguments.
        /// </summary>
        private void GetResponseCallback(IAsyncResult asynchronousResult)
        {
            HttpWebRequest webRequest = asynchronousResult.AsyncState as HttpWebRequest;
            ClubRequestCompletedEventArgs param = new ClubRequestCompletedEventArgs();
            RequestResult result = new RequestResult
            {
                StatusCode = HttpStatusCode.InternalServerError,
                Content = "Internal Server Error"
            };

            try
            {
                using (HttpWebResponse response = webRequest.GetResponse() as HttpWebResponse)
                using (Stream s = response.GetResponseStream())
                using (StreamReader reader = new StreamReader(s))
                {
                    reader.Peek();
                    result.StatusCode = response.StatusCode;
                    result.StatusDescription = "Status Description = " + response.StatusDescription + "\n\r";
                    result.Content = reader.ReadToEnd();
                }
            }

            catch (WebException exw)
            {
                param.Exception = exw;
                if (exw.Status == WebExceptionStatus.ProtocolError)
                {
                    using (WebResponse resp = exw.Response)
                    {
                        HttpWebResponse webresponse = (HttpWebResponse)resp;
                        try
                        {
                            using (StreamReader sr = new StreamReader(resp.GetResponseStream()))
                            {
                                result.StatusCode = webresponse.StatusCode;
                                result.StatusDescription = "Status Description = " + webresponse.StatusDescription + "\n\r";
                                result.Content = sr.ReadToEnd();
                            }
                        }
                        catch (Exception ex)
                        {
                            param.Exception = ex;
                        }
                    }
                }

                // Only these two statuses map to 400, and the second assignment leaves
                // StatusDescription empty.
                if (exw.Status == WebExceptionStatus.NameResolutionFailure ||
                    exw.Status == WebExceptionStatus.TrustFailure)
                {
                    result.StatusCode = HttpStatusCode.BadRequest;
                    result.StatusDescription = "Status Description = " + exw.ToString() + "\n\r";
                    result.StatusDescription = string.Empty;
                }
            }

            // Released before the event is raised, so a handler can start the next call without
            // blocking.
            if (Semaphore != null)
                Semaphore.Release();

            if (ClubRequestCompleted != null)
            {
                param.RequestResult = result;
                ClubRequestCompleted?.Invoke(this, param);

                PostByteArray = null;
            }
        }
        #endregion

        #region Event declaration/handling

        public event ClubRequestCompletedEventHandler ClubRequestCompleted;

        #endregion
        #region IDisposable

        /// <summary>
        /// Only drops the reference to the last request; the static semaphore is left as it is.
        /// </summary>
        public void Dispose()
        {
            if (Request != null)
                Request = null;
        }

        #endregion
    }
}
