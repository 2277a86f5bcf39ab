/*
 * Defines a settable contract for a template pack with a numeric id, a name and a description.
 */
namespace DrameTra.ReportLibrary
{
    public interface ISITemplatePack
    {
        int id { get; set; }
        string Name { get; set; }
        string Description { get; set; }
    }
}
