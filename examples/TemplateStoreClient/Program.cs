using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using DrameTra.ReportDistributor;

/// <summary>
/// The template store client's jobs, end to end: starts the store's stand-in on a folder of
/// templates (*.al_), publishes them to a product, lists what the store offers, runs the updates
/// into a BI host repository folder and deletes a push directive.
/// </summary>
static class Program
{
    static void Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.WriteLine("TemplateStoreClient.exe <template folder> <repository folder> [port]");
            return;
        }
        int port = args.Length > 2 ? int.Parse(args[2]) : 5080;
        using (var store = new TemplateStore.TemplateStoreServer(port, args[0]))
        {
            store.Start();
            Run("http://127.0.0.1:" + port + "/api", args[1]).Wait();
        }
    }

    static async Task Run(string baseUri, string repository)
    {
        var creator = new ObjectCreator(baseUri);
        var retriever = new ObjectRetriever(baseUri);
        int product = (int)await creator.CreateProduct("Sage 50 US Accounting", "SG50US", "");
        foreach (var template in await retriever.GetTemplates())
            await creator.CreateTemplatePushDirective(product, template.id, "Live", "Store Reports", "");

        foreach (var p in await retriever.GetProducts()) Console.WriteLine("Product {0}: {1}", p.id, p.Code);
        foreach (var t in await retriever.GetTemplateUpdates("SG50US"))
            Console.WriteLine("Update: {0} -> {1} / {2} (pack '{3}')", t.Name, t.ConnectionName, t.FolderName, t.TemplatePackName);

        var updater = new ReportUpdater(baseUri, repository);
        updater.Status += Console.WriteLine;
        await updater.SetImportInstructions(new List<string>(), "SG50US");
        await updater.RunAllUpdates();

        foreach (var s in await retriever.GetTemplateDownloadStatistics(-1)) Console.WriteLine("Downloaded {0}: {1} time(s)", s.name, s.count);
        var first = (await retriever.GetTemplateUpdates("SG50US")).First();
        await new ObjectDeletor(baseUri).DeleteTemplatePushDirective(first.TemplatePushDirectiveId);
        Console.WriteLine("Deleted directive {0}; {1} update(s) left", first.TemplatePushDirectiveId, (await retriever.GetTemplateUpdates("SG50US")).Count);
    }
}
