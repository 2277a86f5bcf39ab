/*
 * Creates back-office objects, a product and a template push directive, by serializing their
 * fields to JSON and handing that text to a new JsonReader bound to the matching resource path
 * under the base URI. Each call wires the reader's two notifications to this class, which
 * re-raises them through its own events, so a caller subscribes once here rather than to each
 * short-lived reader. The base URI is fixed at construction, while the token is passed on every
 * call.
 */
using DrameTra.RestClient;
using System;
using System.Threading.Tasks;

namespace DrameTra.ReportDistributor
{
    public class ObjectCreator
    {
        public delegate void HttpStatus(string Status);
        public event HttpStatus HttpStatusMessage;

        public delegate void HttpActionInitiated(string Action, string Uri);
        public event HttpActionInitiated HttpActionStarted;

        /// <summary>
        /// Resource paths such as /BackofficeProduct are appended as is, so a trailing slash here
        /// would produce a double slash.
        /// </summary>
        private string _baseURI = "";

        public ObjectCreator(string BaseURI)
        {
            _baseURI = BaseURI;
        }

        public async Task<Newtonsoft.Json.Linq.JValue> CreateProduct(string ProductName, string Code, string authorizationToken)
        {
            // Prepare HTTP call to create the product
            JsonReader jsonReader = new JsonReader(_baseURI + "/BackofficeProduct", authorizationToken);
            // Handlers are attached before the request so that notifications raised during it
            // reach this class's subscribers.
            jsonReader.HttpMsg += new JsonReader.HttpResponseReceived(jsonReader_HttpMsg);
            jsonReader.HttpActionStarted += new JsonReader.HttpActionInitiated(jsonReader_HttpActionStarted);
            // The serializer escapes a quote or backslash in the name or code.
            string PostData = Newtonsoft.Json.JsonConvert.SerializeObject(new { Name = ProductName, Code = Code });
            // The awaited value from the reader is returned unchanged to the caller.
            Newtonsoft.Json.Linq.JValue Id = await jsonReader.CreateJSONObjectAsync(PostData);

            return Id;
        }

       

        public async Task<Newtonsoft.Json.Linq.JValue> CreateTemplatePushDirective(int ProductId, int TemplateId, string TargetConnectionName, string TargetReportManagerFolder, string authorizationToken)
        {
            // Prepare HTTP call to create the template push directive
            JsonReader jsonReader = new JsonReader(_baseURI + "/BackofficeTemplatePushDirective", authorizationToken);
            jsonReader.HttpMsg += new JsonReader.HttpResponseReceived(jsonReader_HttpMsg);
            jsonReader.HttpActionStarted += new JsonReader.HttpActionInitiated(jsonReader_HttpActionStarted);
            // The ids are serialized as JSON strings rather than numbers, so ProductId 7 is sent
            // as "7".
            string PostData = Newtonsoft.Json.JsonConvert.SerializeObject(new { ProductId = ProductId.ToString(),
                                TemplateId = TemplateId.ToString(), TargetConnectionName = TargetConnectionName,
                                TargetReportManagerFolder = TargetReportManagerFolder });
            Newtonsoft.Json.Linq.JValue Id = await jsonReader.CreateJSONObjectAsync(PostData);

            return Id;
        }

        // Forward HTTP notifications to subscribers
        private void jsonReader_HttpMsg(JsonReader sender, string Message)
        {
            // With no subscriber the event is null, so the message is dropped.
            if (HttpStatusMessage != null)
                HttpStatusMessage(Message);
        }
        private void jsonReader_HttpActionStarted(string Action, string Uri)
        {
            if (HttpActionStarted != null)
                HttpActionStarted(Action, Uri);
        }
    }
}
