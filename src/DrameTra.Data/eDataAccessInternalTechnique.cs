/*
 * Lists the two provider choices for data access: OLE DB or SqlClient.
 */
using System.Data.OleDb;
using System.Data.SqlClient;

namespace DrameTra.Data
{
    public enum eDataAccessInternalTechnique
    {
        eUseOLEDB,
        eUseSQLClient
    }
}
