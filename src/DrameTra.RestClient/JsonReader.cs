/*
 * Wraps one HttpClient bound to a base URL and sends JSON GET, POST and DELETE requests plus a
 * binary download against it. A constructor sets a timeout in minutes, a JSON Accept header and a
 * Bearer header, with the token either given or taken from APIDeployedEnvironmentDetails for the
 * URL. The JSON methods raise HttpActionStarted before sending and HttpMsg after the reply, then
 * parse the body with Json.NET. Only GetJSONArrayAsync rewraps failures and maps 404 to null.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.IO;

namespace DrameTra.RestClient
{
    public class JsonReader
    {
        /// <summary>
        /// Raised after a reply with text such as "404 - Not Found", built from the numeric status
        /// and the reason phrase.
        /// </summary>
        public delegate void HttpResponseReceived(JsonReader m, string Message);
        public event HttpResponseReceived HttpMsg;

        /// <summary>
        /// Raised before a request with the HTTP verb and the target; for POST the target also
        /// carries the body after a newline.
        /// </summary>
        public delegate void HttpActionInitiated(string Action, string Uri);
        public event HttpActionInitiated HttpActionStarted;

        private HttpClient _client;
        private string _url = "";

        /// <summary>
        /// Json object Reader constructor
        /// http://www.asp.net/web-api/overview/web-api-clients/calling-a-web-api-from-a-net-client
        /// The above website shows a client and server example
        /// </summary>
        /// <param name="url"></param>
        public JsonReader(string url, int timeOutThreshold)
        {
            //This will quickly provide information on what mode this app is running in.
            //It will allow us to make decision without constantly refferring and looking up the global settings.
            APIDeployedEnvironmentDetails cfgDeployedEnv = new APIDeployedEnvironmentDetails(url);

            _url = url;
            _client = new HttpClient();
            // TimeSpan takes hours, minutes, seconds, so timeOutThreshold counts minutes: 5 gives
            // a five-minute timeout, while zero or negative values are rejected by the
            // HttpClient.Timeout setter.
            _client.Timeout = new TimeSpan(0, timeOutThreshold, 0);
            _client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
            // The token is chosen from the URL's domain and may be null when the matching
            // environment variable is unset.
            _client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", cfgDeployedEnv.BearerToken());
        }

        public JsonReader(string url, string authorizationToken, int timeOutThreshold = 1)
        {
            _url = url;
            _client = new HttpClient();
            _client.Timeout = new TimeSpan(0, timeOutThreshold, 0);
            _client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
            _client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", authorizationToken);
        }

        ~JsonReader()
        {
            _client = null;
        }

        public async Task<JArray> GetJSONArrayAsync()
        {
            string response = "";

            HttpResponseMessage httpMessage = null;

            try
            {
                // Each event is checked for subscribers first, since raising an event with none
                // attached would throw.
                if (HttpActionStarted != null) 
                    HttpActionStarted("GET", _url);

                httpMessage = await _client.GetAsync(_url);

                if (HttpMsg != null && httpMessage != null)
                {
                    HttpMsg(this, Convert.ToInt32(httpMessage.StatusCode).ToString() + " - " + httpMessage.ReasonPhrase);
                }
            }
            catch (TaskCanceledException)
            {
                // HttpClient signals its timeout by cancelling the task, so this case is reported
                // as a timeout; it must stay before the general catch, which would otherwise take
                // it.
                string msg = "A timeout occurred communicating with the Report Server. Please try again later.";
                throw new Exception(msg);
            }
            catch (Exception e)
            {
                string msg;

                // httpMessage is only set here if GetAsync returned and a later step, such as an
                // HttpMsg handler, threw; the status and content are then reported instead.
                if (httpMessage != null)
                {
                    msg = "HTTP Status : " + (Convert.ToInt32(httpMessage.StatusCode).ToString() + " - " + httpMessage.ReasonPhrase + Environment.NewLine + Environment.NewLine);
                    msg += (httpMessage.Content + Environment.NewLine);
                }
                else
                {
                    msg = e.Message + Environment.NewLine;
                    if (e.InnerException != null)
                    {
                        msg += Environment.NewLine;
                        msg += (e.InnerException + Environment.NewLine);
                    }
                }

                throw new Exception(msg);
            }

            try
            {
                // A 404 returns null rather than throwing, so callers must handle a null array;
                // any other non-success status becomes an exception naming the URL.
                if (httpMessage.StatusCode == HttpStatusCode.NotFound)
                    return null;
                else
                    httpMessage.EnsureSuccessStatusCode(); //we know any other error codes will be here so trap all if they do occur
            }
            catch (Exception e)
            {
                throw new Exception(string.Format("Requested API call to {0} failed. The exception detail was {1}{2}", _url, Environment.NewLine, e.Message));
            }

            response = await httpMessage.Content.ReadAsStringAsync();

            // The body is read as a JSON array such as [{"id":1}].
            return JsonConvert.DeserializeObject<JArray>(response);
        }

        public async Task<JObject> GetJSONObjectAsync(string id)
        {
            string response = "";

            HttpResponseMessage httpMsg = null;
            if (HttpActionStarted != null)
                HttpActionStarted("GET", _url + id);

            // The id is appended with no separator, so the base URL must end in one: a base ending
            // in items/ and id 42 request items/42.
            httpMsg = await _client.GetAsync(_url + id);
            if (HttpMsg != null && httpMsg != null)
            {
                HttpMsg(this, Convert.ToInt32(httpMsg.StatusCode).ToString() + " - " + httpMsg.ReasonPhrase);
            }

            httpMsg.EnsureSuccessStatusCode(); //If the response contains an error code, raise an exception

            response = await httpMsg.Content.ReadAsStringAsync();

            return JsonConvert.DeserializeObject<JObject>(response);
        }

        public async Task<byte[]> GetBinaryObject(int id)
        {
            // The request starts here and is awaited below; GetStreamAsync throws for a
            // non-success status, and neither event is raised by this method.
            Task<System.IO.Stream> response = _client.GetStreamAsync(_url + id.ToString());
            
            string tempFile = "";

            System.IO.Stream stream = await response;
            byte[] file;
            try
            {
                // Each download gets a fresh GUID file name, so parallel calls do not collide; the
                // temp_sidownloads folder must already exist because File.Create does not create
                // folders.
                tempFile = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) +
                              @"\temp_sidownloads\" + Guid.NewGuid() + ".tmp";
                using (var fs = System.IO.File.Create(tempFile))
                {
                    stream.CopyTo(fs);
                }

                file = System.IO.File.ReadAllBytes(tempFile);
                System.IO.File.Delete(tempFile);
            }
            finally
            {
                // Disposes the response stream even when writing or reading the temp file throws.
                stream.Dispose();
            }
            stream = null;
                        
            return file;
        }

        public async Task<JValue> CreateJSONObjectAsync(string postBody)
        {
            string response = "";

            string json = postBody;
            
            // The body is sent as given, with its content type set to application/json.
            HttpContent httpContent = new StringContent(json);
            httpContent.Headers.ContentType = new MediaTypeWithQualityHeaderValue("application/json");
            

            HttpResponseMessage httpMessage = null;
            if (HttpActionStarted != null)
                HttpActionStarted("POST", _url + System.Environment.NewLine + json);


            httpMessage = await _client.PostAsync(_url, httpContent);
            if (HttpMsg != null && httpMessage != null)
            {
                HttpMsg(this, Convert.ToInt32(httpMessage.StatusCode).ToString() + " - " + httpMessage.ReasonPhrase);
            }

            httpMessage.EnsureSuccessStatusCode(); //If the response contains an error code, raise an exception

            response = await httpMessage.Content.ReadAsStringAsync();

            // The reply is read as a single JSON value, such as the number 42 or a string.
            return JsonConvert.DeserializeObject<JValue>(response);
        }

        public async Task<JValue> DeleteObject(string postBody)
        {
            string response = "";

            string json = postBody;

            HttpContent httpContent = new StringContent(json);
            httpContent.Headers.ContentType = new MediaTypeWithQualityHeaderValue("application/json");

            HttpResponseMessage httpMessage = null;
            if (HttpActionStarted != null)
                HttpActionStarted("DELETE", _url + "/" + json);

            // postBody is appended to the URL after a slash: a base ending in items and a postBody
            // of 7 give items/7.
            httpMessage = await _client.DeleteAsync(_url + "/" + json);
            if (HttpMsg != null && httpMessage != null)
            {
                HttpMsg(this, Convert.ToInt32(httpMessage.StatusCode).ToString() + " - " + httpMessage.ReasonPhrase);
            }

            httpMessage.EnsureSuccessStatusCode(); //If the response contains an error code, raise an exception

            response = await httpMessage.Content.ReadAsStringAsync();

            return JsonConvert.DeserializeObject<JValue>(response);
        }
    }
}
