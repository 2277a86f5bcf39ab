/*
 * Builds a new Exception whose message names the operation that failed and carries the original
 * exception's message text.
 */
using System;
using System.Text;

namespace DrameTra.Data
{
    public static class DataAccessErrorHandler
    {
        #region " Functions "

        static public Exception FormatException(Exception ex, string FunctionBeingPerformed)
        {
            StringBuilder str = new StringBuilder();

            str.AppendLine("An error occurred.");

            str.AppendFormat("The error while {0}.", FunctionBeingPerformed);

            str.AppendLine("The exception details are:-");
            str.AppendFormat("{0}", ex.Message);

            // The original is not attached as an inner exception, so its type and stack trace are
            // lost.
            return new Exception(str.ToString());
        }

        #endregion
    }
}
