/*
 * Holds an integer id, a name and a description as settable properties, exposed through
 * ISITemplatePack.
 */
using DrameTra.ReportLibrary.BaseObjects;

namespace DrameTra.ReportLibrary
{
    public class SITemplatePack : ISITemplatePack 
    {
        public int id { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
    }
}
