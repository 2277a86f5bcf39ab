using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using DrameTra.Data;
using System.Security.Cryptography;
using DrameTra.ReportLibrary;
using System.IO;
using System.Data.SqlClient;

namespace DrameTra.ReportLibrary
{
    /// <summary>
    /// Data access for the template catalogue: each method opens its own Access on the stored
    /// connection string, so instances hold no other state between calls.
    /// </summary>
    public class SITemplateLibraryDataObjectRetrieval
    {
        private string connectionString = "";

        public SITemplateLibraryDataObjectRetrieval(string ConnectionString)
        {
            connectionString = ConnectionString;
        }


        public List<object> RetrieveProducts()
        {
            // Stays null only if the reader call throws; otherwise the reader's list is returned
            // as is, with one object per row of pl_td_targetproduct.
            List<object> products = null;
            Access ac = new Access(connectionString);

            products = ac.RetrieveDataWithDataReader("SELECT * FROM pl_td_targetproduct");

            return products;
        }
        /// <summary>
        /// This Function will create a Product.
        /// </summary>
        /// <param name="ProductName">The name of the product.</param>
        /// <param name="ProductCode">The product code.</param> 
        /// <returns></returns>
        public int CreateProduct(string ProductName, string ProductCode)
        {
            Access ac = new Access(connectionString);
            ac.InsertRecord("pl_td_targetproduct", new string[] { "name", "code" }, new string[] { ProductName, ProductCode });

            // The new id is read back as the largest id among the products with this code, so a
            // product that another caller creates at the same time is not taken for this one.
            string productId = ac.GetScalarValue("SELECT MAX(id) FROM pl_td_targetproduct WHERE code = @code", "@code", ProductCode);
            // Convert.ToInt32 returns 0 for a null string, so an empty result from the MAX query
            // yields 0 rather than throwing.
            return Convert.ToInt32(productId);
        }




        /// <summary>
        /// This Function inserts push templatedirective for individual product.
        /// </summary>
        /// <param name="ProductId">The id of the product to push the templates to.</param>
        /// <param name="TemplateId">The template id to push.</param>
        /// <param name="TargetConnectionName">The Target Report Manager Connection name of targeted product</param>
        /// <param name="TargetReportManagerFolder">The Target Report Manager Connection name for storage of templates</param>
        public void CreatetemplatePushDirective(int ProductId, int TemplateId, string TargetConnectionName, string TargetReportManagerFolder)
        {
            Access ac = new Access(connectionString);
            // All values are passed as strings, so the int ids are turned into text here and the
            // column types must accept that text.
            ac.InsertRecord("pl_td_template_push_directive",
                new string[] { "product_id", "template_id", "targetconnection", "targetfolder" },
                new string[] { ProductId.ToString(), TemplateId.ToString(),
                    TargetConnectionName, TargetReportManagerFolder });

        }

        /// <summary>
        /// This Function deletes push templatedirective for individual product.
        /// </summary>
        /// <param name="pushId">The id of the push template</param>
        public void DeletetemplatePushDirective(int pushId)
        {
            Access ac = new Access(connectionString);
            // Deletes by the push directive's own id, not by product or template, so exactly the
            // row created for one product and template pair is removed.
            ac.DeleteRecord("pl_td_template_push_directive", "id", pushId.ToString());
        }


        /// <summary>
        /// This Function retrieve product templates to push to targeted product
        /// </summary>
        /// <param name="ProductId">The id of the push template</param>
        /// <returns>A List(Of Objects): ProductName, Template, TargetReportConnection and Target Report Folder</returns>
        public List<object> RetrieveTemplateTargets(int ProductId)
        {
            // The two LEFT JOINs keep a pushed template that belongs to no pack, with null pack
            // columns; a template in several packs comes back once per pack.
            StringBuilder query = new StringBuilder("");
            query.AppendLine("SELECT");
            query.AppendLine("tmplt.id,");
            query.AppendLine("tmplt.name,");
            query.AppendLine("tpd.targetconnection,");
            query.AppendLine("tpd.targetfolder,");
            query.AppendLine("tmplt.extra_3 AS description,");
            query.AppendLine("tp.name AS TemplatePack,");
            query.AppendLine("tp.description AS TemplatePackDescription,");
            query.AppendLine("tpd.id AS TemplatePushDirectiveId,");
            query.AppendLine("tmplt.extra_1 as preview_url");
            query.AppendLine("FROM pl_td_template_push_directive AS tpd");
            query.AppendLine("INNER JOIN pl_libs AS tmplt");
            query.AppendLine("ON tpd.template_id = tmplt.id");
            query.AppendLine("LEFT JOIN pl_template_pack_libs tpl");
            query.AppendLine("ON tmplt.id = tpl.pl_lib_id");
            query.AppendLine("LEFT JOIN pl_template_pack tp");
            query.AppendLine("ON tpl.pl_template_pack_id = tp.id");
            // The product id is bound as a parameter, while RetrieveProductTemplatePacks also
            // writes it into the select list as a literal.
            query.AppendLine("WHERE tpd.product_id = @productid");

            Access ac = new Access(connectionString);
            List<object> productTemplates = ac.RetrieveDataWithDataReader(query.ToString(), "@productid", ProductId.ToString());
            ac = null;
            return productTemplates;
        }



        /// <summary>
        /// This Method retrieves the template pack infor for all products
        /// </summary>
        /// <returns></returns>
        public List<object> RetrieveAllTemplatePacks()
        {
            List<object> products = null;
            Access ac = new Access(connectionString);
            StringBuilder query = new StringBuilder("");
            query.AppendLine("SELECT");
            query.AppendLine("tmplt.id,");
            query.AppendLine("tmplt.name,");
            query.AppendLine("tpd.targetconnection,");
            query.AppendLine("tpd.targetfolder,");
            query.AppendLine("tmplt.extra_3 AS description,");
            query.AppendLine("tp.name AS TemplatePack,");
            query.AppendLine("tp.description AS TemplatePackDescription,");
            query.AppendLine("tpd.id AS TemplatePushDirectiveId,");
            query.AppendLine("tmplt.extra_1 as preview_url");
            query.AppendLine("FROM pl_td_template_push_directive AS tpd");
            query.AppendLine("INNER JOIN pl_libs AS tmplt");
            query.AppendLine("ON tpd.template_id = tmplt.id");
            query.AppendLine("LEFT JOIN pl_template_pack_libs tpl");
            query.AppendLine("ON tmplt.id = tpl.pl_lib_id");
            query.AppendLine("LEFT JOIN pl_template_pack tp");
            query.AppendLine("ON tpl.pl_template_pack_id = tp.id");
            // Same columns and joins as RetrieveTemplateTargets but with no product filter, so
            // every directive of every product is returned, ordered by directive id.
            query.AppendLine("ORDER BY tpd.id");


            products = ac.RetrieveDataWithDataReader(query.ToString());


            return products;
        }

        /// <summary>
        /// This Function retrieve product templates by its packs to push to targeted product
        /// </summary>
        /// <param name="ProductId">The id of the push template</param>
        /// <returns>A List(Of Objects): ProductName, Template, TargetReportConnection and Target Report Folder</returns>
        public List<object> RetrieveProductTemplatePacks(int ProductId)
        {
            StringBuilder query = new StringBuilder("");
            // DISTINCT collapses the per-template rows to one row per pack; pushed templates with
            // no pack all fall into a single row with null pack name and description.
            query.AppendLine("SELECT DISTINCT ");
            // The id is an int, so writing it straight into the text cannot change the query's
            // shape; it only echoes the product id back in every row.
            query.AppendLine(ProductId.ToString());
            query.AppendLine(" AS ProductId, "); 
            // The product name is always returned empty; callers must fill it in themselves if
            // they need it.
            query.AppendLine("'' AS ProductName, ");
            query.AppendLine("tp.name AS TemplatePack,");
            query.AppendLine("tp.description AS TemplatePackDescription");  
            query.AppendLine("FROM pl_td_template_push_directive AS tpd");
            query.AppendLine("INNER JOIN pl_libs AS tmplt");
            query.AppendLine("ON tpd.template_id = tmplt.id");
            query.AppendLine("LEFT JOIN pl_template_pack_libs tpl");
            query.AppendLine("ON tmplt.id = tpl.pl_lib_id");
            query.AppendLine("LEFT JOIN pl_template_pack tp");
            query.AppendLine("ON tpl.pl_template_pack_id = tp.id");
            query.AppendLine("WHERE tpd.product_id = @productid");

            Access ac = new Access(connectionString);
            List<object> productTemplates = ac.RetrieveDataWithDataReader(query.ToString(), "@productid", ProductId.ToString());
            ac = null;
            return productTemplates;
        }


        /// <summary>
        /// This Function retrieves all templates in the pl_libs
        /// </summary>
        /// <returns>List of templates</returns>
        public List<object> RetrieveTemplates()
        {
            Access ac = new Access(connectionString);
            // Only rows with type 2 and active set to -1 are listed, newest id first.
            List<object> templates = ac.RetrieveDataWithDataReader("SELECT id, name, description, extra_1 FROM pl_libs WHERE type = 2 and active = -1 order by id DESC");
            ac = null;
            return templates;
        }

        /// <summary>
        /// This Function retrieves all packs in the pl_template_pack
        /// </summary>
        /// <returns>List of packs</returns>
        public List<object> RetrieveTemplatePacks()
        {
            Access ac = new Access(connectionString);
            List<object> templatepacks = ac.RetrieveDataWithDataReader("SELECT * FROM [pl_template_pack]");
            ac = null;
            return templatepacks;
        }

        /// <summary>
        /// This Function retrieves template name to product log transactions for push templates
        /// </summary>
        /// <returns>template name string value. </returns>
        public string GetTemplateName(string id)
        {
            Access ac = new Access(connectionString);
            // An id that matches no row gives whatever GetScalarValue returns for an empty result,
            // not an exception from this method.
            string templatename =  ac.GetScalarValue("SELECT name FROM [pl_libs] where id = @id", "id", id);
            ac = null;
            return templatename;
        } 
        

        /// <summary>
        /// This Function counts the number of times how many [SI Template] has been downloaded or pushed after installation to deployment users
        /// </summary>
        /// <returns>download count</returns>
        public int GetTemplateDownloadCount(string id)
        {
            Access ac = new Access(connectionString);
            // Counts the download rows of the template whose id is the argument.
            string downloadcount = ac.GetScalarValue("SELECT COUNT(*) FROM [pl_td_template_push_downloads] WHERE template_id = @id", "id", id);
            ac = null;
            // Int32.Parse throws on null or non-numeric text; COUNT(*) always returns a number, so
            // it only fails if GetScalarValue yields no text.
            return Int32.Parse(downloadcount);
        }

        /// <summary>
        /// This Function counts the Aggregates of  downloaded SI Templates after installation to deployment users
        /// </summary>
        /// <returns>product name|template name|download_count</returns>
        public List<object> GetAggregateStatistics()
        {
            StringBuilder query = new StringBuilder("");
            query.AppendLine("SELECT ");
            query.AppendLine("COUNT(down.id)");
            query.AppendLine(" AS DownloadCount, ");  
            query.AppendLine("prod.name AS Product, ");
            query.AppendLine("libs.name AS Template ");
            query.AppendLine("FROM pl_td_template_push_downloads AS down");
            query.AppendLine("INNER JOIN pl_td_template_push_directive AS dir");
            // Downloads are matched to directives by template id alone, so a template pushed to
            // two products counts each download under both products.
            query.AppendLine("ON down.template_id = dir.template_id");
            query.AppendLine("INNER JOIN pl_libs AS libs");
            query.AppendLine("ON dir.template_id = libs.id");
            query.AppendLine("INNER JOIN pl_td_targetproduct AS prod");
            query.AppendLine("ON dir.product_id = prod.id");
            // Only downloads after the fixed date in this filter are counted; older rows never
            // show up in these aggregates.
            query.AppendLine("WHERE [download_date] > '06 October 2015'");
            query.AppendLine("GROUP BY prod.name, libs.name ");
            // Highest counts come first; ties are broken by product name, then template name, so
            // the order is stable between calls.
            query.AppendLine("ORDER BY count(down.id) DESC, prod.name, libs.name ");
            Access ac = new Access(connectionString);
            List<object> AggregateStatistics = ac.RetrieveDataWithDataReader(query.ToString());
            ac = null;
            return AggregateStatistics;
        }


        /// <summary>
        /// This Function counts the logged SIRC actions per deployment, action and month
        /// </summary>
        /// <returns>action count|environment name|stat name|action type|month|year</returns>
        public List<object> GetSIRCUSageStatistics()
        {
            StringBuilder query = new StringBuilder("");
            query.AppendLine("SELECT ");
            query.AppendLine("COUNT(*) AS action_count,");
            query.AppendLine("environ.name AS environ_name, ");
            query.AppendLine("stats.name AS stat_name,");
            query.AppendLine("stats.action_type AS action_type,");
            query.AppendLine("MONTH(stats.stat_date) AS month,");
            query.AppendLine("YEAR(stats.stat_date) AS year");
            query.AppendLine("FROM pl_sirc_action_stats AS stats");
            query.AppendLine("INNER JOIN pl_sirc_deployment as environ");
            // Actions whose deployment guid has no matching deployment row are dropped by the
            // inner join and never counted.
            query.AppendLine("ON stats.pl_sirc_deployment_guid_id = environ.guid_id");
            query.AppendLine("GROUP BY");
            query.AppendLine("environ.name,");
            query.AppendLine("stats.name,");
            query.AppendLine("stats.action_type,");
            // Grouping by month and year together keeps the same month in different years apart,
            // for example March 2015 and March 2016.
            query.AppendLine("MONTH(stats.stat_date),");
            query.AppendLine("YEAR(stats.stat_date)");
            query.AppendLine("ORDER BY COUNT(*) DESC");
            Access ac = new Access(connectionString);
            List<object> AggregateStatistics = ac.RetrieveDataWithDataReader(query.ToString());
            ac = null;
            return AggregateStatistics;
        }


        /// <summary>
        /// This method calculates all download count per template
        /// </summary>
        /// <returns>List of objects</returns>
        public List<object> GetTemplateDownloadCounts()
        {
            Access ac = new Access(connectionString);
            // One row per template; each download is counted once, however many of the products
            // the template is pushed to.
            List<object> list = ac.RetrieveDataWithDataReader(@"SELECT pl_libs.name, pl_libs.id, COUNT(DISTINCT pl_td_template_push_downloads.id) 'count' FROM pl_td_template_push_downloads INNER JOIN pl_libs ON pl_td_template_push_downloads.template_id = pl_libs.id INNER JOIN pl_td_template_push_directive ON pl_td_template_push_directive.Template_ID = pl_td_template_push_downloads.template_id INNER JOIN pl_td_targetproduct ON pl_td_template_push_directive.product_id = pl_td_targetproduct.id WHERE pl_libs.mod_dt_stamp > '2015-09-30' AND download_date > '2015-10-05' AND [pl_td_targetproduct].[name] <> 'Sage 50 US v17' GROUP BY pl_libs.name, pl_libs.id");
            ac = null;

            return list;
        }

        /// <summary>
        /// This method calculates all download count per report
        /// </summary>
        /// <returns>List of objects</returns>
        public List<object> GetReportAggregateStats()
        {
            Access ac = new Access(connectionString);
            // Unlike GetTemplateDownloadCounts, this has no date, product or directive filter:
            // every logged download is counted once per template.
            List<object> list = ac.RetrieveDataWithDataReader(@"SELECT pl_libs.name, pl_libs.id, count(*) AS 'count' from pl_td_template_push_downloads INNER JOIN pl_libs ON pl_td_template_push_downloads.template_id = pl_libs.id GROUP BY pl_libs.name, pl_libs.id");
            ac = null;

            return list;
        }


        /// <summary>
        /// Retrieves the binary blob converting it temp file and returning as a stream 
        /// </summary>
        /// <returns></returns>
        public Stream GetSITemplateBlobStream(string id, string tempFileFolder)
        {

            //create query to retireve binary    
            int templateId;
            // A non-numeric id leaves templateId at 0 and the query then looks for id 0, while the
            // raw id string is still written to the download log.
            int.TryParse(id, out templateId);
            StringBuilder query = new StringBuilder();
            // templateId is an int, so formatting it into the text cannot inject SQL; NOLOCK reads
            // the blob without waiting on writers, so it may see uncommitted data.
            query.AppendFormat("SELECT [binary] FROM [pl_libs] (NOLOCK) WHERE [id]= {0}", templateId);
            string queryString = query.ToString();

            Access ac = new Access(connectionString);

            //log the template download
            DateTime time = System.DateTime.Now;
            // Minute precision only: two downloads of one template in the same minute log the same
            // timestamp text.
            string timeFormat = "d MMM yyyy HH:mm";
            // The download is logged before the blob is read, so a failed or missing blob still
            // counts as a download.
            ac.InsertRecord("pl_td_template_push_downloads", new string[] { "template_id", "download_date" }, new string[] { id, time.ToString(timeFormat) });

            // The blob is written under tempFileFolder and returned as a stream; the caller owns
            // the stream and must dispose it.
            return ac.GetBlobStreamFromSQLDb(queryString, tempFileFolder);
        }




        /// <summary>
        /// Logs SIRC Action Stats from client
        /// </summary>
        /// <param name="domainIdentifier">Background GUID of the CURRENT customer environment's hostname</param>
        /// <param name="actionName">Action being performed   </param>
        /// <param name="actionType">"Serviceside" or "Clientside" as the action and action type</param>
        /// <param name="additionalInfo1">Additional Logging Used For With Client IP Address Or Unique ID"</param>
        /// <param name="additionalInfo2">Placeholder With Content "Placeholder 2"</param>
        /// <param name="additionalInfo3">Placeholder With Content "Placeholder 3"</param>
        public void LogSIRCActionStatistic(string domainIdentifier, string actionName, string actionType, string additionalInfo1, string additionalInfo2, string additionalInfo3)
        {
            //post to db
            Access ac = new Access(connectionString);

            // The stored procedure's parameter names are spelled "aditional", and the names here
            // must match them exactly.
            string action = "sp_log_sirc_action_stat";
            string[] actionParameters = new string[]{"@domain_identifier","@name","@action_type", 
                "@aditional_info_1", "@aditional_info_2","@aditional_info_3"};

            // Values are matched to parameter names by position, so both arrays must keep the same
            // order and length.
            string[] actionValues = new string[] { domainIdentifier, actionName,
                                                     actionType, additionalInfo1,
                                                     additionalInfo2, additionalInfo3 };

            //store action
            ac.ExecStoredProc(action, actionParameters, actionValues);
        }
    }
}
