// Stand-in for the maker's SVF authoring library (Obmevan.ForgeAuthor), which can't be had here.
// An SVF document keeps a node tree and its metadata; SaveToFolder writes it as the folder's 3d.svf (JSON),
// LoadFromSvfFile/LoadFromZipFile read it back.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Newtonsoft.Json;
using Obmevan.ForgeEngine.Types.Misc;

namespace Obmevan.ForgeAuthor.Svf
{
    public class SvfDocument : IDisposable, IEnumerable<SvfNode>
    {
        public const string SvfFileName = "3d.svf";

        private int lastId;

        /// <summary>Compare fragments by mesh and placement (see SvfFragmentCollection.Equals).</summary>
        public static bool EnabledAdvancedMeshCompare { get; set; }

        public SvfDocument()
        {
            Model = new SvfNode { Document = this, Id = NextId() };
        }

        public SvfNode Model { get; private set; }

        public Metadata Metadata { get; set; } = new Metadata();

        internal int NextId()
        {
            return ++lastId;
        }

        public static SvfDocument LoadFromSvfFile(string svfFile)
        {
            return Load(File.ReadAllText(svfFile));
        }

        public static SvfDocument LoadFromZipFile(string zipFile)
        {
            using (var zip = ZipFile.OpenRead(zipFile))
            {
                var entry = zip.Entries.FirstOrDefault(e => e.Name == SvfFileName);
                if (entry == null)
                    throw new FileNotFoundException(SvfFileName + " not in " + zipFile);
                using (var reader = new StreamReader(entry.Open()))
                    return Load(reader.ReadToEnd());
            }
        }

        private static SvfDocument Load(string json)
        {
            var file = JsonConvert.DeserializeObject<SvfFile>(json);
            var doc = new SvfDocument { Metadata = file.Metadata ?? new Metadata() };
            doc.Model = file.Model ?? new SvfNode();
            doc.lastId = 0;
            doc.Attach(doc.Model, null);
            return doc;
        }

        // dbIds are given in tree order from 1 (the model root).
        private void Attach(SvfNode node, SvfNode parent)
        {
            node.Document = this;
            node.Parent = parent;
            node.Id = NextId();
            foreach (var child in node.Children)
                Attach(child, node);
        }

        public SvfNode FindNodeById(int id)
        {
            return this.FirstOrDefault(n => n.Id == id);
        }

        public void SaveToFolder(string folder, bool overwrite = false)
        {
            var file = Path.Combine(folder, SvfFileName);
            if (File.Exists(file) && !overwrite)
                throw new IOException(file + " exists");
            Directory.CreateDirectory(folder);
            File.WriteAllText(file, JsonConvert.SerializeObject(new SvfFile { Metadata = Metadata, Model = Model }, Formatting.Indented));
        }

        /// <summary>Drops the tree (the nodes imported elsewhere stay there).</summary>
        public void Reset()
        {
            lastId = 0;
            Model = new SvfNode { Document = this, Id = NextId() };
        }

        public void Dispose()
        {
        }

        /// <summary>Every node, the model root first, depth first.</summary>
        public IEnumerator<SvfNode> GetEnumerator()
        {
            var stack = new Stack<SvfNode>();
            stack.Push(Model);
            while (stack.Count > 0)
            {
                var node = stack.Pop();
                yield return node;
                for (int i = node.Children.Count - 1; i >= 0; i--)
                    stack.Push(node.Children[i]);
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        private class SvfFile
        {
            public Metadata Metadata { get; set; }
            public SvfNode Model { get; set; }
        }
    }
}
