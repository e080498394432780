// Stand-in for Word's automation object "Word.Application" (and the Microsoft.Office.Interop.Word primary interop
// assembly that names it), which cannot be had here: there is no Office and no COM. CreateObject("word.application")
// finds this class through its ProgId attribute. Only the members PingTai calls are served; documents are real
// .docx files read and written with NPOI (binary .doc files cannot be opened).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>The creatable Word application object.</summary>
    [ProgId("Word.Application")]
    public class Application : _Application
    {
    }

    /// <summary>Word's _Application: the members of Application (here, as in Word's interop, Application.Application
    /// is declared on this base).</summary>
    public abstract class _Application
    {
        private readonly Documents _documents;

        internal _Application()
        {
            _documents = new Documents((Application)this);
        }

        /// <summary>The application itself.</summary>
        public Application Application { get { return (Application)this; } }

        public Documents Documents { get { return _documents; } }

        /// <summary>The document opened or added last (Nothing when none is open).</summary>
        public Document ActiveDocument { get { return _documents.Active; } }

        /// <summary>The selection (insertion point) of the active document.</summary>
        public Selection Selection
        {
            get
            {
                if (ActiveDocument == null) throw new InvalidOperationException("No document is open.");
                return ActiveDocument.Selection;
            }
        }

        /// <summary>There is no Word window; the flag is kept for the callers.</summary>
        public bool Visible { get; set; }

        /// <summary>Quits: every open document is closed; with SaveChanges True they are saved first.</summary>
        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            bool save = SaveChanges is bool && (bool)SaveChanges;
            if (save)
                foreach (Document d in _documents)
                    d.Save();
            _documents.Clear();
        }
    }

    public class Documents : IEnumerable
    {
        private readonly Application _app;
        private readonly List<Document> _list = new List<Document>();

        internal Documents(Application app)
        {
            _app = app;
        }

        internal Document Active { get { return _list.Count == 0 ? null : _list[_list.Count - 1]; } }

        /// <summary>Opens an existing .docx file; it becomes the active document.</summary>
        public Document Open(object FileName)
        {
            Document d = Document.Load(_app, Convert.ToString(FileName));
            _list.Add(d);
            return d;
        }

        /// <summary>Adds a new empty document.</summary>
        public Document Add()
        {
            Document d = Document.CreateNew(_app);
            _list.Add(d);
            return d;
        }

        internal void Remove(Document d)
        {
            _list.Remove(d);
        }

        internal void Clear()
        {
            _list.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            return new List<Document>(_list).GetEnumerator();
        }
    }

    public enum WdFindWrap
    {
        wdFindStop = 0,
        wdFindContinue = 1,
        wdFindAsk = 2
    }

    public enum WdReplace
    {
        wdReplaceNone = 0,
        wdReplaceOne = 1,
        wdReplaceAll = 2
    }

    public enum WdUnits
    {
        wdStory = 6
    }
}
