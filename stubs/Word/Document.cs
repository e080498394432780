// Stand-in for Word's Document automation object (Microsoft.Office.Interop.Word.Document), which cannot be had here.
// A Document is a real .docx held by NPOI (XWPF); printing goes to files as PrintSpool says.
using System;
using System.Collections.Generic;
using System.IO;
using NPOI.XWPF.UserModel;

namespace Microsoft.Office.Interop.Word
{
    public class Document
    {
        private readonly Application _app;
        private Selection _selection;

        private Document(Application app, XWPFDocument doc, string fullName)
        {
            _app = app;
            Doc = doc;
            FullName = fullName;
        }

        internal XWPFDocument Doc { get; private set; }

        /// <summary>The file the document was opened from or last saved to.</summary>
        public string FullName { get; private set; }

        /// <summary>The file name without its folder (the folder may be written with backslashes).</summary>
        public string Name { get { return Path.GetFileName(FullName.Replace('\\', '/')); } }

        internal Selection Selection
        {
            get
            {
                if (_selection == null) _selection = new Selection(this);
                return _selection;
            }
        }

        internal static Document Load(Application app, string fileName)
        {
            if (!File.Exists(fileName))
                throw new FileNotFoundException("Word cannot find the file '" + fileName + "'.", fileName);
            byte[] bytes = File.ReadAllBytes(fileName);
            // D0 CF 11 E0 opens an OLE2 compound file: a Word 97-2003 .doc, which NPOI cannot edit.
            if (bytes.Length >= 4 && bytes[0] == 0xD0 && bytes[1] == 0xCF && bytes[2] == 0x11 && bytes[3] == 0xE0)
                throw new NotSupportedException("'" + fileName + "' is a Word 97-2003 document; save the template as .docx.");
            XWPFDocument doc;
            using (var ms = new MemoryStream(bytes))
                doc = new XWPFDocument(ms);
            return new Document(app, doc, fileName);
        }

        internal static Document CreateNew(Application app)
        {
            var doc = new XWPFDocument();
            doc.CreateParagraph();
            return new Document(app, doc, "Document1.docx");
        }

        /// <summary>
        /// The paragraphs of the main text story in reading order, table cells included (nested tables too);
        /// headers, footers and text boxes are other stories.
        /// </summary>
        internal List<XWPFParagraph> MainStory()
        {
            var list = new List<XWPFParagraph>();
            AddParagraphs(Doc.BodyElements, list);
            return list;
        }

        private static void AddParagraphs(IEnumerable<IBodyElement> elements, List<XWPFParagraph> list)
        {
            foreach (IBodyElement e in elements)
            {
                var p = e as XWPFParagraph;
                if (p != null)
                {
                    list.Add(p);
                    continue;
                }
                var t = e as XWPFTable;
                if (t == null) continue;
                foreach (XWPFTableRow row in t.Rows)
                    foreach (XWPFTableCell cell in row.GetTableCells())
                        AddParagraphs(cell.BodyElements, list);
            }
        }

        public void SaveAs(object FileName = null)
        {
            string name = FileName == null || FileName is System.Reflection.Missing ? FullName : Convert.ToString(FileName);
            WriteTo(name);
            FullName = name;
        }

        internal void Save()
        {
            WriteTo(FullName);
        }

        /// <summary>Prints the document as it stands now (see PrintSpool).</summary>
        public void PrintOut()
        {
            PrintSpool.Print(Name, ".docx", false, WriteTo);
        }

        /// <summary>Shows the print preview (see PrintSpool).</summary>
        public void PrintPreview()
        {
            PrintSpool.Print(Name, ".docx", true, WriteTo);
        }

        internal void WriteTo(string fileName)
        {
            using (var ms = new MemoryStream())
            {
                Doc.Write(ms);
                File.WriteAllBytes(fileName, ms.ToArray());
            }
        }
    }
}
