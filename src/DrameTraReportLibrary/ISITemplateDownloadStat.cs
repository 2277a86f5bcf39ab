/*
 * Defines a settable contract pairing a numeric id and a name with an integer count.
 */
namespace DrameTra.ReportLibrary
{
   public interface ISITemplateDownloadStat
    {
       int count { get; set; }

       string name { get; set; }

       int id { get; set; }
    }
}
