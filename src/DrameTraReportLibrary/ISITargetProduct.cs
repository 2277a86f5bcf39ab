/*
 * Defines a settable contract for a product with a numeric id, a name and a code.
 */
namespace DrameTra.ReportLibrary
{
    public interface ISITargetProduct
    {
        int id { get; set; }
        string ProductName { get; set; }
        string Code { get; set; }
    }
}
