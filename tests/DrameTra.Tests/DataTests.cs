/*
 * Checks the data layer's guards and helpers without a reachable database. SQL calls that carry a
 * quote in a value must fail with the injection message before any connection is tried. The error
 * formatter must build a fixed message. The file stream, the DBNull mapping and the JSON helper
 * are exercised on their own. xUnit's Assert.Throws<Exception> matches the exact type, so these
 * tests also require a plain Exception rather than a subclass.
 */
using System;
using System.IO;
using DrameTra.Data;
using DrameTra.ReportLibrary;
using DrameTra.RestClient;
using Xunit;

namespace DrameTra.Tests
{
    public class DataTests
    {
        /// <summary>
        /// Points at localhost with a one-second connect timeout; if a guard ran only after
        /// connecting, the call would fail with a connection error and the message asserts would
        /// not match.
        /// </summary>
        const string NoServer = "Server=localhost,1;Database=none;Connect Timeout=1";

        [Fact]
        public void InjectionGuardRejectsQuotesBeforeConnecting()
        {
            var access = new Access(NoServer);
            var scalar = Assert.Throws<Exception>(() => access.GetScalarValue("SELECT 1", "@id", "1' OR '1'='1"));
            Assert.Equal("Value contains characters that could result in SQL injection. Call Rejected.", scalar.Message);
            Assert.Throws<Exception>(() => access.RetrieveDataWithDataReader("SELECT 1", "@id", "'"));
            Assert.Throws<Exception>(() => access.GetDataObjectArray("t'"));

            // InsertRecord wraps the guard's rejection in its own operation message, so both texts
            // are checked with Contains rather than Equal.
            var insert = Assert.Throws<Exception>(() => access.InsertRecord("t", new[] { "a" }, new[] { "it's" }));
            Assert.Contains("The error while insert data.", insert.Message);
            Assert.Contains("SQL injection", insert.Message);
            Assert.Throws<Exception>(() => access.DeleteRecord("t", "id", "1'"));
        }

        [Fact]
        public void TemplateLibraryGuardsItsInserts()
        {
            var library = new SITemplateLibraryDataObjectRetrieval(NoServer);
            // An ordinary name with an apostrophe is rejected too, because the guard refuses any
            // single quote, not only injection patterns.
            var ex = Assert.Throws<Exception>(() => library.CreateProduct("O'Brien Accounting", "OBA"));
            Assert.Contains("SQL injection", ex.Message);
            Assert.Contains("SQL injection", Assert.Throws<Exception>(() => library.GetTemplateName("1'")).Message);
        }

        [Fact]
        public void ErrorHandlerNamesTheOperationAndKeepsTheMessage()
        {
            Exception ex = DataAccessErrorHandler.FormatException(new InvalidOperationException("disk full"), "writing");
            // Layout: a fixed first line, then "The error while " plus the operation, with no
            // space before the details label, then the original message on its own line; the
            // original exception is not chained as InnerException.
            Assert.Equal("An error occurred." + Environment.NewLine + "The error while writing.The exception details are:-" + Environment.NewLine + "disk full", ex.Message);
            Assert.Null(ex.InnerException);
        }

        [Fact]
        public void SelfDisposingFileStreamDeletesItsFile()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, "template");
            using (var s = new SelfDisposingFileStream(file))
                Assert.Equal("template", new StreamReader(s).ReadToEnd());
            Assert.False(File.Exists(file));
        }

        [Fact]
        public void MapDBNullStringGivesEmptyForDbNull()
        {
            Assert.Equal(string.Empty, WorkerFunctions.MapDBNullString(DBNull.Value));
            Assert.Equal("Sales", WorkerFunctions.MapDBNullString("Sales"));
        }

        [Fact]
        public void JsonHelperFillsDataContracts()
        {
            var target = (SITemplateTarget)new JsonHelper().JsonStringToObject(
                "{\"id\":7,\"Name\":\"Sales\",\"Description\":\"d\",\"ConnectionName\":\"Live\",\"FolderName\":\"Reports\",\"TemplatePackName\":\"Pack\",\"TemplatePackDescription\":\"pd\",\"TemplatePushDirectiveId\":3}",
                typeof(SITemplateTarget));
            Assert.Equal(7, target.id);
            Assert.Equal("Sales", target.Name);
            Assert.Equal("Live", target.ConnectionName);
            Assert.Equal(3, target.TemplatePushDirectiveId);
        }
    }
}
