using System;

namespace DrameTra.ReportLibrary
{
    /// <summary>
    /// Helpers for mapping values read from the database into plain .NET types.
    /// </summary>
    public static class WorkerFunctions
    {
        /// <summary>
        /// This function maps SQLDB DbNull values to string.Empty
        /// </summary>
        /// <param name="DBValue"></param>
        public static string MapDBNullString(object DBValue)
        {
            // A non-null value that is not a string throws InvalidCastException; a C# null, unlike
            // DBNull, is returned as null rather than empty.
            return (DBValue == DBNull.Value ? string.Empty : (string)DBValue);
        }
    }
}
