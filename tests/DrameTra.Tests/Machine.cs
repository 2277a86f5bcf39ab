/*
 * Creates real folders, files and registry keys for one test and deletes the tracked ones on
 * dispose. The assembly attribute turns off parallel test runs, since the tests share these
 * machine-wide locations as well as environment variables and static caches.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DrameTra.Tests
{
    /// <summary>
    /// Sets up the folders, files and registry keys that the detectors read, and removes them again.
    /// </summary>
    public class Machine : IDisposable
    {
        readonly List<string> _folders = new List<string>();
        readonly List<Tuple<RegistryKey, string>> _keys = new List<Tuple<RegistryKey, string>>();

        public static string CommonAppData => Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

        /// <summary>A new empty folder that is removed on dispose.</summary>
        public string Folder(string path = null)
        {
            path = path ?? Path.Combine(Path.GetTempPath(), "drametra-" + Guid.NewGuid().ToString("N"));
            // An existing folder at the given path is deleted with its contents first, so the
            // caller always gets an empty one.
            if (Directory.Exists(path)) Directory.Delete(path, true);
            Directory.CreateDirectory(path);
            _folders.Add(path);
            return path;
        }

        public string File(string path, string text = "")
        {
            // Parent folders are created but not tracked, so a file is removed only when it lies
            // inside a tracked folder.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            System.IO.File.WriteAllText(path, text);
            return path;
        }

        public RegistryKey Key(RegistryKey root, string path)
        {
            // The caller owns the returned open key handle.
            _keys.Add(Tuple.Create(root, path));
            return root.CreateSubKey(path);
        }

        public static void RemoveKey(RegistryKey root, string path)
        {
            // Deletes the whole subtree and does nothing when the key is absent.
            root.DeleteSubKeyTree(path, false);
        }

        public void Dispose()
        {
            foreach (var k in _keys) RemoveKey(k.Item1, k.Item2);
            foreach (var f in _folders)
                if (Directory.Exists(f)) Directory.Delete(f, true);
        }
    }
}
