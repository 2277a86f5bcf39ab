using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Evdavia.NET.Interfaces.Metabase;

/// <summary>
/// Does the BI host's part: reads the metabase updates of an update assembly through IMetabaseUpdateSet.
/// </summary>
static class Program
{
    static void Main(string[] args)
    {
        string path = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Evdavia.NET.Metabase.dll");
        foreach (Type t in Assembly.LoadFrom(path).GetTypes().Where(t => typeof(IMetabaseUpdateSet).IsAssignableFrom(t)))
            foreach (IMetabaseUpdate update in ((IMetabaseUpdateSet)Activator.CreateInstance(t)).All())
                Console.WriteLine("Update {0} for key {1}:{2}{3}", update.Version, update.RelevantOEMKey, Environment.NewLine, update.UpdateScript);
    }
}
