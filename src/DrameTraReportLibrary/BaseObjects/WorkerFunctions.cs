/*
 * Declares a public class with no members, fields or behavior.
 */
namespace DrameTra.ReportLibrary.BaseObjects
{
    public class WorkerFunctions
    {



    }

}
