/*
 * Adds no members beyond a parameterless constructor that calls the EvdaviaCollection base.
 */
using Evdavia.NET.Interfaces;

namespace DrameTra.ReportDistributor
{
    public class ImportFilesCollectionFromWebAPI : EvdaviaCollection
    {
        public ImportFilesCollectionFromWebAPI() : base() { }
    }
}
