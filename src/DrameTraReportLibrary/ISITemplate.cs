/*
 * Defines a settable contract for a template with a numeric id, a name and a description.
 */
namespace DrameTra.ReportLibrary
{
   public interface ISITemplate
    {
       int id { get; set; }

       string Name { get; set; }

       string Description { get; set; }
    }
}
