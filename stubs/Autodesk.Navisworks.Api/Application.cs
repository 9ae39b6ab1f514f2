// Stand-in for the Navisworks host API (Autodesk.Navisworks.Api), which can't be had here.
// Navisworks holds one active document with the models appended to it; here the host program sets it.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.Navisworks.Api
{
    /// <summary>
    /// The running Navisworks: its active document.
    /// </summary>
    public static class Application
    {
        private static Document activeDocument = new Document();

        /// <summary>
        /// The document open in the main window (never null; empty when nothing is open).
        /// </summary>
        public static Document ActiveDocument
        {
            get { return activeDocument; }
            set { activeDocument = value ?? new Document(); }
        }
    }

    /// <summary>
    /// An open document: the models appended to it.
    /// </summary>
    public class Document
    {
        public Document()
        {
            Models = new DocumentModels();
        }

        public DocumentModels Models { get; }
    }

    /// <summary>
    /// The models of a document, in the order they were appended.
    /// </summary>
    public class DocumentModels : IEnumerable<Model>
    {
        private readonly List<Model> models = new List<Model>();

        public int Count
        {
            get { return models.Count; }
        }

        public Model this[int index]
        {
            get { return models[index]; }
        }

        /// <summary>
        /// The first model appended (null when there is none).
        /// </summary>
        public Model First
        {
            get { return models.Count == 0 ? null : models[0]; }
        }

        /// <summary>
        /// Appends a model, as opening or appending a file does in Navisworks.
        /// </summary>
        public void Add(Model model)
        {
            models.Add(model);
        }

        public IEnumerator<Model> GetEnumerator()
        {
            return models.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>
    /// One model loaded into the document.
    /// </summary>
    public class Model
    {
        /// <summary>
        /// The file Navisworks loaded (a cache .nwc for a converted source file, or the .nwd/.nwc itself).
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// The original file the model was converted from (e.g. .rvt, .ifc, .dwg); the loaded file for native files.
        /// </summary>
        public string SourceFileName { get; set; }
    }
}
