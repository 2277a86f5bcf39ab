/*
 * Declares the data-access operations a backend provides: scalar queries, whole tables as 2D
 * arrays, reader-based retrieval, and record inserts and deletes.
 */
using System.Collections.Generic;

namespace DrameTra.Data
{
    public interface IAccess 
    {
        string GetScalarValue(string SQL);
        string GetScalarValue(string SQL, string parameterName, object parameterValue);
        object[,] GetDataObjectArray(string tableName);
        /// <summary>
        /// The single query parameter is optional, with an empty name and a null value by default.
        /// </summary>
        List<object> RetrieveDataWithDataReader(string SQL, string parameterName = "", object parameterValue = null);
        void InsertRecord(string TableName, string[] fields, string[] values);
        void DeleteRecord(string TableName, string idFieldName, string idValue);
    }
}
