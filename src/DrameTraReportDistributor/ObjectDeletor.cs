/*
 * Deletes a template push directive by id through a JsonReader bound to the directive resource
 * under the base URI. It re-raises the reader's status and action notifications through its own
 * events. Unlike the creator, it takes the token once at construction and uses it for every
 * request.
 */
using DrameTra.RestClient;
using System;
using System.Threading.Tasks;

namespace DrameTra.ReportDistributor
{
    public class ObjectDeletor
    {
        public delegate void HttpStatus(string Status);
        public event HttpStatus HttpStatusMessage;

        public delegate void HttpActionInitiated(string Action, string Uri);
        public event HttpActionInitiated HttpActionStarted;

        private string _baseURI = "";
        /// <summary>
        /// The one-argument constructor leaves this at its initial value, which is then given to
        /// each reader.
        /// </summary>
        private string _authorizationToken = "";

        public ObjectDeletor(string BaseURI)
        {
            _baseURI = BaseURI;
        }

        public ObjectDeletor(string BaseURI, string authorizationToken)
        {
            _baseURI = BaseURI;
            _authorizationToken = authorizationToken;
        }

        public async Task DeleteTemplatePushDirective(int PushDirectiveId)
        {
            // Prepare HTTP call to delete the template push directive
            string Id = PushDirectiveId.ToString();
            JsonReader jsonReader = new JsonReader(_baseURI + "/BackofficeTemplatePushDirective", _authorizationToken);
            jsonReader.HttpMsg += new JsonReader.HttpResponseReceived(jsonReader_HttpMsg);
            jsonReader.HttpActionStarted += new JsonReader.HttpActionInitiated(jsonReader_HttpActionStarted);

            await jsonReader.DeleteObject(Id);
        }

        // Forward HTTP notifications to subscribers
        private void jsonReader_HttpMsg(JsonReader sender, string Message)
        {
            // Messages are dropped when no handler is attached.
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
