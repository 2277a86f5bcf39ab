/*
 * These tests run the template store client classes over HTTP against a TemplateStoreServer that
 * each test class instance starts on its own loopback port, serving the folder built in the
 * constructor. Publish seeds the store through ObjectCreator, and each test then reads back
 * through ObjectRetriever, ObjectDeletor, ReportUpdater or JsonReader. It checks results against
 * the files, log lines and push directives it created. xUnit builds a new instance per test, so
 * each test gets fresh files and an empty store, and Dispose shuts the server down afterwards.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using DrameTra.ReportDistributor;
using DrameTra.RestClient;
using TemplateStore;
using Xunit;

namespace DrameTra.Tests
{
    /// <summary>
    /// The template store client (ObjectRetriever, ObjectCreator, ObjectDeletor, ReportUpdater and
    /// JsonReader) against the store's stand-in, started here on a free local port.
    /// </summary>
    public class TemplateStoreClientTests : IDisposable
    {
        readonly Machine _m = new Machine();
        /// <summary>
        /// Root folder handed to the server, holding two .al_ templates, one of them under a
        /// Finance subfolder, and the usage log.
        /// </summary>
        readonly string _templates;
        /// <summary>
        /// Every client is built from this address, so requests go only to the server started in
        /// the constructor.
        /// </summary>
        readonly string _baseUri;
        readonly TemplateStoreServer _server;

        public TemplateStoreClientTests()
        {
            _templates = _m.Folder();
            _m.File(_templates + "/Balance Sheet.al_", "balance");
            _m.File(_templates + "/Finance/Income Statement.al_", "income");
            // Three pipe-separated log lines, of which the first two share environment, action,
            // type and month, so DownloadsAreStoredAndCounted expects them to collapse into one
            // usage row with a count of 2.
            _m.File(_templates + "/sirc_actions.log", "Head Office|Open|Clientside|2016-03-01\nHead Office|Open|Clientside|2016-03-20\nBranch|Run|Serviceside|2016-04-02\n");
            int port = FreePort();
            _baseUri = "http://127.0.0.1:" + port + "/api";
            _server = new TemplateStoreServer(port, _templates);
            _server.Start();
        }

        /// <summary>
        /// Binding to port 0 makes the operating system pick an unused port, which is read back and
        /// released so the server can bind it.
        /// </summary>
        static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        /// <summary>
        /// Disposing the server releases its port before the next test instance picks another.
        /// </summary>
        public void Dispose()
        {
            _server.Dispose();
            _m.Dispose();
        }

        /// <summary>A product with a push directive for each template, to the given connection and folder.</summary>
        async Task<int> Publish(string code, string connection, string folder)
        {
            // Template ids 1 and 2 are assumed to be the two template files in the served folder,
            // and each gets one push directive for the new product.
            var creator = new ObjectCreator(_baseUri);
            int product = (int)(await creator.CreateProduct("Product " + code, code, "token"));
            foreach (int template in new[] { 1, 2 })
                await creator.CreateTemplatePushDirective(product, template, connection, folder, "token");
            return product;
        }

        [Fact]
        public async Task CreatesListsAndDeletesThroughTheStore()
        {
            await Publish("SG50US", "Live", "Sales");
            // The backslash in this folder name is checked later to come back unchanged from the
            // store.
            await Publish("PASEVO", "Other", @"Stock\Levels");
            var retriever = new ObjectRetriever(_baseUri);

            var products = await retriever.GetProducts();
            // Products come back in creation order.
            Assert.Equal(new[] { "SG50US", "PASEVO" }, products.Select(p => p.Code));
            Assert.Equal(new[] { "Balance Sheet", "Income Statement" }, (await retriever.GetTemplates()).Select(t => t.Name));

            var updates = await retriever.GetTemplateUpdates("SG50US");
            Assert.Equal(new[] { "Balance Sheet", "Income Statement" }, updates.Select(u => u.Name));
            // Income Statement sits in the Finance subfolder, which the store reports as its
            // template pack name.
            Assert.Equal("Finance", updates[1].TemplatePackName);
            Assert.All(updates, u => Assert.Equal("Live", u.ConnectionName));
            // Two products with one directive per template each give 2 × 2 = 4 entries.
            Assert.Equal(4, (await retriever.GetTemplatesForAllProducts()).Count);
            Assert.Equal(@"Stock\Levels", (await retriever.GetTemplateUpdates("PASEVO"))[0].FolderName);

            await new ObjectDeletor(_baseUri).DeleteTemplatePushDirective(updates[0].TemplatePushDirectiveId);
            Assert.Equal(new[] { "Income Statement" }, (await retriever.GetTemplateUpdates("SG50US")).Select(u => u.Name));
            // Deleting an id the store does not hold surfaces as an HttpRequestException rather
            // than being ignored.
            await Assert.ThrowsAsync<System.Net.Http.HttpRequestException>(() => new ObjectDeletor(_baseUri).DeleteTemplatePushDirective(99));

            // Quotes in the product name must survive JSON encoding on the way in and out.
            int quoted = (int)await new ObjectCreator(_baseUri).CreateProduct("Sage 50 \"Premium\"", "SG50PR", "token");
            Assert.Equal("Sage 50 \"Premium\"", (await retriever.GetProducts()).Single(p => p.id == quoted).ProductName);
        }

        [Fact]
        public async Task DownloadsAreStoredAndCounted()
        {
            await Publish("SG50US", "Live", "Sales");
            var retriever = new ObjectRetriever(_baseUri);
            string target = _m.Folder();
            // The download goes through a temp_sidownloads folder under local application data,
            // and CreateDirectory does nothing if it already exists.
            Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "/temp_sidownloads");
            await retriever.RetrieveReportFromServer(2, "Income Statement", target);
            Assert.Equal("income", File.ReadAllText(target + "/Income Statement.al_"));

            // With -1 the single download of template 2 shows up with count 1, while asking with 1
            // gives an empty list.
            var stats = await retriever.GetTemplateDownloadStatistics(-1);
            Assert.Equal(2, Assert.Single(stats).id);
            Assert.Equal(1, stats[0].count);
            Assert.Empty(await retriever.GetTemplateDownloadStatistics(1));
            var aggregate = Assert.Single(await retriever.GetAggregateDownloadStats());
            Assert.Equal(("Product SG50US", "Income Statement", 1), (aggregate.ProductName, aggregate.TemplateName, aggregate.DownloadCount));

            var usage = await retriever.GetSIRCAggregateUsageStats();
            // The rows carry month and year taken from each log date, with the count-2 Head Office
            // row listed before the Branch row.
            Assert.Equal(new[] { "2|Head Office|Open|Clientside|3|2016", "1|Branch|Run|Serviceside|4|2016" },
                usage.Select(u => string.Join("|", u.Count, u.EnvironmentName, u.StatName, u.StatActionType, u.Month, u.Year)));
        }

        [Fact]
        public async Task UpdaterImportsWhatTheRepositoryLacks()
        {
            await Publish("SG50US", "Live", "Sales");
            string repo = _m.Folder();
            _m.File(repo + "/connections.txt", "Live\n");
            var updater = new ReportUpdater(_baseUri, repo);
            var progress = new List<double>();
            bool complete = false;
            updater.Progress += p => progress.Add(p);
            updater.Complete += () => complete = true;

            // The repository has only the connection list and no reports, yet Balance Sheet, the
            // name passed in, is marked as needing no action while Income Statement is marked for
            // import.
            await updater.SetImportInstructions(new List<string> { "Balance Sheet" }, "SG50US");
            var actions = updater.UpdateInstructions.Cast<ReportUpdateInstruction>().ToDictionary(i => i.ImportFile.Name, i => i.Action);
            Assert.Equal(eReportUpdateAction.eNoActionRequired, actions["Balance Sheet"]);
            Assert.Equal(eReportUpdateAction.eImportNew, actions["Income Statement"]);

            // Running the updates writes the file under Reports/<folder>, adds a
            // folder|name|connection|0 line to reports.txt, and raises Progress up to 100 before
            // Complete. It also leaves the temp download folder empty.
            await updater.RunAllUpdates();
            Assert.True(complete);
            Assert.Equal(100, progress.Last());
            Assert.Equal("income", File.ReadAllText(repo + "/Reports/Sales/Income Statement.al_"));
            Assert.Equal(new[] { "Sales|Income Statement|Live|0" }, File.ReadAllLines(repo + "/reports.txt"));
            Assert.Empty(Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "/temp_sidownloads"));
        }

        [Theory]
        [InlineData("", "Sales", "The import file [WEB:1] has no Target connection specified")]
        [InlineData("Live", "", "The import file [WEB:1] has no Target Folder specified")]
        [InlineData("Unknown", "Sales", "The connection Unknown does not exist in the Repository.")]
        public async Task PreUpdateChecksStopBeforeAnyDownload(string connection, string folder, string message)
        {
            // Publishing with a blank connection, a blank folder or a connection missing from
            // connections.txt sets up each failing case.
            await Publish("SG50US", connection, folder);
            string repo = _m.Folder();
            _m.File(repo + "/connections.txt", "Live\n");
            var updater = new ReportUpdater(_baseUri, repo);
            await updater.SetImportInstructions(new List<string>(), "SG50US");
            // The check throws a plain Exception synchronously, and no reports.txt exists
            // afterwards, so nothing was written.
            Assert.Equal(message, Assert.Throws<Exception>(() => updater.RunPreUpdateAssertions()).Message);
            Assert.False(File.Exists(repo + "/reports.txt"));
        }

        [Fact]
        public async Task JsonReaderAnswersNotFoundAsNullAndWrapsOtherFailures()
        {
            // A path the server does not know, which answers 404, yields null rather than an
            // exception.
            Assert.Null(await new JsonReader(_baseUri + "/nothing/here/", 1).GetJSONArrayAsync());
            string url = _baseUri + "/templatedownload/first";
            // This path answers 400, which JsonReader wraps in an Exception naming the URL and
            // carrying the status.
            var ex = await Assert.ThrowsAsync<Exception>(() => new JsonReader(url, 1).GetJSONArrayAsync());
            Assert.StartsWith("Requested API call to " + url + " failed.", ex.Message);
            Assert.Contains("400", ex.Message);
        }

        [Fact]
        public async Task BearerTokenFollowsTheAddress()
        {
            // The fixture's server is shut down so this test can run its own server that requires
            // a bearer token.
            _server.Dispose();
            int port = FreePort();
            Environment.SetEnvironmentVariable("DRAMETRA_STAGING_AUTH_TOKEN", "staging-token");
            using (var server = new TemplateStoreServer(port, _templates, "staging-token"))
            {
                server.Start();
                string root = "http://127.0.0.1:" + port;
                // A URL containing the teststage segment makes JsonReader send the token from
                // DRAMETRA_STAGING_AUTH_TOKEN, while the plain /api URL with an integer second
                // argument gets 401. Passing the token string directly is accepted.
                Assert.NotNull(await new JsonReader(root + "/teststage.example/api/products/", 1).GetJSONArrayAsync());
                var refused = await Assert.ThrowsAsync<Exception>(() => new JsonReader(root + "/api/products/", 1).GetJSONArrayAsync());
                Assert.Contains("401", refused.Message);
                Assert.NotNull(await new JsonReader(root + "/api/products/", "staging-token").GetJSONArrayAsync());
            }
            // Clearing the variable keeps the staging token from reaching later tests.
            Environment.SetEnvironmentVariable("DRAMETRA_STAGING_AUTH_TOKEN", null);
        }
    }
}
