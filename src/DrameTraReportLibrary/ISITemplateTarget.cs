/*
 * Defines a settable contract that places a template pack's name and description with a connection
 * name and a folder name.
 */
namespace DrameTra.ReportLibrary
{
    public interface ISITemplateTarget
    {
        string ConnectionName { get; set; }
        string FolderName { get; set; }

        string TemplatePackName { get; set; }

        string TemplatePackDescription { get; set; }
    }
}
