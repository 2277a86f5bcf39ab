using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Newtonsoft.Json.Linq;
using System.Threading.Tasks;
using DrameTra.RestClient;
using DrameTra.ReportLibrary;

namespace DrameTra.ReportDistributor
{
    /// <summary>
    /// This class wraps JsonReader calls against one base URI, turns the JSON arrays it returns
    /// into typed lists, and passes reader progress messages on through its own events.
    /// </summary>
    public class ObjectRetriever
    {


        private string _baseURI = "";


        /// <summary>
        /// ObjectRetriever Class. This Class is responsible for retrieving report server objects.  The constructor takes the BaseURI
        /// </summary>
        /// <param name="BaseURI"></param>
        public ObjectRetriever(string BaseURI)
        {
            _baseURI = BaseURI;
        }

        public delegate void HttpStatus(ObjectRetriever o, string Status);
        public event HttpStatus HttpStatusMessage;

        public delegate void HttpActionInitiated(string Action, string Uri);
        public event HttpActionInitiated HttpActionStarted;

        /// <summary>
        /// Retrieves the the binary report template file.
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public async Task RetrieveReportFromServer(int id, string name, string storagePath)
        {
            // The file is written as storagePath\name.al_; for example, storagePath "C:\R" and
            // name "Sales" give "C:\R\Sales.al_".
            string fullFileName = string.Format("{0}\\{1}{2}",storagePath, name, ".al_");
            byte[] buff = null;
            JsonReader jsonReader = null;

            try
            {

                bool success = false;
                try
                {
                    jsonReader = new JsonReader(string.Format(_baseURI + "/{0}/", "templatedownload"),1);
                    // Thread.Sleep blocks the calling thread rather than yielding; the pauses grow
                    // from 1 s to 2 s to 3 s before and after each attempt, so three attempts can
                    // block for up to 12 s in total.
                    Thread.Sleep(1000);
                    buff = await jsonReader.GetBinaryObject(id).ConfigureAwait(false);
                    Thread.Sleep(1000);
                    success = true; //template was successfully downloaded
                }
                catch (Exception)
                {
                    success = false;
                }
                
                // A failed first attempt leaves buff null, so this second attempt runs; a null
                // result without an exception also triggers it. Unlike the first attempt, an
                // exception here is not caught and reaches the outer catch.
                if ( buff == null || !success)
                {
                    jsonReader = new JsonReader(string.Format(_baseURI + "/{0}/", "templatedownload"),2);
                    Thread.Sleep(2000);
                    buff = await jsonReader.GetBinaryObject(id).ConfigureAwait(false);
                    Thread.Sleep(2000);
                    success = true; //template was successfully downloaded
                }

                // This third attempt only runs if the second returned null without throwing,
                // because success is set to true after every completed call.
                if (buff == null || !success)
                {
                    jsonReader = new JsonReader(string.Format(_baseURI + "/{0}/", "templatedownload"), 2);
                    Thread.Sleep(3000);
                    buff = await jsonReader.GetBinaryObject(id).ConfigureAwait(false);
                    Thread.Sleep(3000);
                    success = true; //template was successfully downloaded
                    
                }

                // This branch is reached only if the last attempt returned null, since every path
                // that gets here with a buffer has success set to true.
                if (buff == null || !success)
                    throw new Exception("An error occureed trying to download the report " + name);
                else
                {
                    // An existing file with the same name is removed first, so a completed
                    // download always replaces the local copy.
                    if (File.Exists(fullFileName)) File.Delete(fullFileName);
                    File.WriteAllBytes(fullFileName, buff);
                    jsonReader = null;
                    buff = null;
                }


            }
            catch(Exception ex)
            {
                // Rethrowing with "throw ex" resets the stack trace to this method.
                throw ex;
            }
        }



        /// <summary>
        /// Retrieves list of templates from server 
        /// </summary>
        /// <returns></returns>
        public async Task<List<SITemplate>> GetTemplates()
        {

            //Calling the template list endpoint
            List<object> lst = await GetSIObjects(_baseURI, eSIObjectTypes.eTemplate, "");
            List<DrameTra.ReportLibrary.SITemplate> retLst = new List<ReportLibrary.SITemplate>();
            
            foreach (dynamic o in lst)
            {
                // Each element is a SITemplate built by RetrieveSIObjects, so this cast cannot
                // fail for this object type.
                retLst.Add((DrameTra.ReportLibrary.SITemplate)o);
            }
            return retLst;
        }



        /// <summary>
        /// Retrieves a list of products that support the Report Distributor.
        /// </summary>
        /// <returns></returns>
        public async Task<List<SITargetProduct>> GetProducts()
        {
            //Calling the product endpoint
            List<object> lst = await GetSIObjects(_baseURI, eSIObjectTypes.eProduct, "");
            List<SITargetProduct> retLst = new List<SITargetProduct>();

            foreach (dynamic o in lst)
            {
                retLst.Add((DrameTra.ReportLibrary.SITargetProduct)o);
            }

            return retLst;
        }

        /// <summary>
        /// Retrieves updates associated eith different products from the server.
        /// </summary>
        /// <param name="productCode">Code forthe product.</param>
        /// <returns></returns>
        public async Task<List<SITemplateTarget>> GetTemplateUpdates(string productCode)
        {


            List<object> lst = await GetSIObjects(_baseURI, eSIObjectTypes.eTemplateTarget, productCode);
            List<SITemplateTarget> retLst = new List<SITemplateTarget>();
            foreach (dynamic o in lst)
            {
                retLst.Add((DrameTra.ReportLibrary.SITemplateTarget)o);
            }

            return retLst;
        }



        /// <summary>
        /// Retrieves updates for all products from the server.
        /// </summary>
        /// <returns></returns>
        public async Task<List<SITemplateTarget>> GetTemplatesForAllProducts()
        {

            List<object> lst = await GetSIObjects(_baseURI, eSIObjectTypes.eTemplateTarget, "");
            List<SITemplateTarget> retLst = new List<SITemplateTarget>();
            foreach (dynamic o in lst)
            {
                retLst.Add((DrameTra.ReportLibrary.SITemplateTarget)o);
            }

            return retLst;
        }


        /// <summary>
        /// Retrieves stats for the reports the clients has installedc.
        /// </summary>
        /// <param name="id">Report id, or -1 for all reports.</param>
        /// <returns></returns>
        public async Task<List<SITemplateDownloadStat>> GetTemplateDownloadStatistics(int id)
        {

            // The id is passed as text but is not used in the URI for this object type, so the
            // server returns the full statistics list.
            List<object> lst = await GetSIObjects(_baseURI, eSIObjectTypes.eTemplateDownloadCount, id.ToString());
            List<SITemplateDownloadStat> retLst = new List<SITemplateDownloadStat>();
            foreach (dynamic o in lst)
            {
                SITemplateDownloadStat stat = (DrameTra.ReportLibrary.SITemplateDownloadStat)o;
                // The server list is filtered on the client: an id of -1 keeps every statistic,
                // and any other id keeps only the matching entries.
                if (stat.id == id || id == -1) retLst.Add(stat);
            }

            return retLst;
        }


        /// <summary>
        /// Retrieves aggregate stats for the reports the clients has installed.
        /// </summary>
        /// <returns></returns>
        public async Task<List<SIAggregateReportDownoadStats>> GetAggregateDownloadStats()
        {
            //Calling the SIAggregateReportDownoadStats endpoint 
            List<object> lst = await GetSIObjects(_baseURI, eSIObjectTypes.eAggregateDownloadStat, "");
            List<SIAggregateReportDownoadStats> retLst = new List<SIAggregateReportDownoadStats>();
            foreach (dynamic o in lst)
            {
                retLst.Add((DrameTra.ReportLibrary.SIAggregateReportDownoadStats)o);
            }
            return retLst;
        }


        /// <summary>
        /// Retrieves aggregate SIRC Usage stats .
        /// </summary>
        /// <returns></returns>
        public async Task<List<SIRCAggregateUsageStats>> GetSIRCAggregateUsageStats()
        {
            List<object> lst = await GetSIObjects(_baseURI, eSIObjectTypes.eSIRCAggregateUsageStats, "");
            List<SIRCAggregateUsageStats> retLst = new List<SIRCAggregateUsageStats>();
            foreach (dynamic o in lst)
            {
                retLst.Add((DrameTra.ReportLibrary.SIRCAggregateUsageStats)o);
            }
            return retLst;
        }

        private enum eSIObjectTypes
        {
            eProduct,
            eTemplate,
            eTemplateTarget,
            eTemplateDownloadCount,
            eAggregateDownloadStat,
            eSIRCAggregateUsageStats
        }


        /// <summary>
        /// Retrieves a generic list of objects from the JSON Rest API
        /// </summary>
        /// <param name="BaseURI"></param>
        /// <param name="SIObjectType"></param>
        /// <param name="optionalResourceID"></param>
        /// <returns></returns>
        private async Task<List<object>> GetSIObjects(string BaseURI, eSIObjectTypes SIObjectType, string optionalResourceID = "")
        {


            string Uri = "";
            Type objectType = null;
            string resource = "";

            // An unlisted type leaves Uri empty and objectType null, and these are passed on
            // unchanged.
            switch (SIObjectType)
            {
                // The first two cases build the URI from the BaseURI parameter, and the others use
                // _baseURI; the public methods pass _baseURI, so both are the same value.
                case eSIObjectTypes.eProduct: Uri = string.Format(BaseURI + "/{0}/{1}", "products", ""); objectType = typeof(SITargetProduct); resource = "Product"; break;
                case eSIObjectTypes.eTemplate: Uri = string.Format(BaseURI + "/{0}/{1}", "templates", ""); objectType = typeof(SITemplate); resource = "Reports"; break;
                // Only template updates append optionalResourceID to the path; an empty product
                // code gives ".../templateupdates/", which GetTemplatesForAllProducts uses to
                // fetch every product.
                case eSIObjectTypes.eTemplateTarget: Uri = string.Format(_baseURI + "/{0}/{1}", "templateupdates", optionalResourceID); objectType = typeof(SITemplateTarget); resource = "Report Updates"; break;
                case eSIObjectTypes.eTemplateDownloadCount: Uri = string.Format(_baseURI + "/{0}/{1}", "statistics", ""); objectType = typeof(SITemplateDownloadStat); resource = "Report Download Statistics"; break;
                case eSIObjectTypes.eAggregateDownloadStat: Uri = string.Format(_baseURI + "/{0}/{1}", "AggregateStatistics", ""); objectType = typeof(SIAggregateReportDownoadStats); resource = "Report Download Aggregate Statistics"; break;
                case eSIObjectTypes.eSIRCAggregateUsageStats: Uri = string.Format(_baseURI + "/{0}/{1}", "SIRCUsageAggregateStatistics", ""); objectType = typeof(SIRCAggregateUsageStats); resource = "SIRC Aggregate Usage Statistics"; break;

            }

            // The resource text is used only in the error message if the retrieval fails.
            List<object> ret = await RetrieveSIObjects(Uri, objectType, resource);
            return ret;
        }

        /// <summary>
        /// Retrieves a list of objects of the given type from the JSON Rest API
        /// </summary>
        /// <param name="URI"></param>
        /// <param name="SIObjectType"></param>
        /// <param name="ResourceDesc"></param>
        /// <returns></returns>
        private async Task<List<object>> RetrieveSIObjects(string URI, Type SIObjectType, string ResourceDesc)
        {
            JsonReader jsonReader = null;
            JArray jSIObjects = null;

            List<Object> retVal = new List<Object>();

            try
            {

                jsonReader = new JsonReader(URI, 1);

                //Setup event listeners
                jsonReader.HttpMsg += jsonReader_HttpMsg;
                jsonReader.HttpActionStarted += jsonReader_HttpActionStarted;

                //Read list of files serialized as an JSON array from Rest API
                jSIObjects = await jsonReader.GetJSONArrayAsync();

                // A null array gives an empty list rather than an exception, so callers always get
                // a list back.
                if (jSIObjects == null) return retVal;

                int i = 0;

                // The loop variable is not used; each element is read again through the index i,
                // which must stay in step with the enumeration.
                foreach (JObject jSIObject in jSIObjects)
                {

                    //Create new object instance, serialize from json and add to list.
                    object obj = null;
                    // Each element is converted from its JSON text into an instance of
                    // SIObjectType, so the list holds objects the public methods can cast
                    // directly.
                    JsonHelper helper = new JsonHelper();
                    obj = helper.JsonStringToObject((jSIObjects[i].ToString()), SIObjectType);
                    retVal.Add(obj);
                    i++;
                }
            }
            catch (Exception ex)
            {
                //Handle errors with meaningful responses and message
                string Msg = "";
                Msg = string.Format("An error occurred retrieving a list of Northwind Analytics {0} from the Server.", ResourceDesc) + Environment.NewLine + Environment.NewLine;
                Msg += ex.Message;
                // The new exception keeps the original's InnerException rather than the original
                // exception, so the original stack trace is lost, but its message is copied into
                // the text.
                throw new Exception(Msg, ex.InnerException);

            }

            finally
            {
                jsonReader = null;

            }
            return retVal;
        }


        //Status msg. so that caller can decide what it wants to do with the  messages
        void jsonReader_HttpMsg(JsonReader m, string Message)
        {
            // Messages are passed on only when a caller has subscribed; with no subscriber they
            // are dropped.
            if (HttpStatusMessage != null) HttpStatusMessage(this, Message);
        }

        void jsonReader_HttpActionStarted(string Action, string Uri)
        {
            if (HttpActionStarted != null) HttpActionStarted(Action, Uri);
        }


    } //Class Retriever
}
