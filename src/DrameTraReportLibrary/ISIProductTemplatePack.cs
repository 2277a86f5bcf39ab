/*
 * Defines a settable contract tying a product's number and name to one template pack's name and
 * description.
 */
namespace DrameTra.ReportLibrary
{
    public interface ISIProductTemplatePack
    {
        int ProdcutId { get; set; }
        string ProdcutName { get; set; }
        string TemplatePackName { get; set; }
        string TemplatePackDescription { get; set; }
    }
}
