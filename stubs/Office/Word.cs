// Stand-in for Microsoft Word's automation object "Word.Application" (Office and COM are not
// available under Mono). Mono's CreateObject("Word.Application") makes the class below that
// carries this ProgId. It holds only the members the suite calls through late binding, and does
// the work on real documents with DocumentFormat.OpenXml: a document file holds Open XML (.docx)
// content whatever its name says (.doc and .dot templates included). The selection is an
// insertion point: GoTo a bookmark, type text, add or delete table rows, move to the next cell.
// Making Word (or its window) visible writes each open document back to the file it came from.
// CheckSpelling replaces each word that Hunspell (Debian's en_US dictionary) does not know with
// its first suggestion, a plain stand-in for Word's spelling dialog.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using WeCantSpell.Hunspell;

namespace OfficeStandIn.Word
{
    [ComVisible(true)]
    [ProgId("Word.Application")]
    public class WordApplication
    {
        private bool _visible;
        internal readonly List<Document> OpenDocuments = new List<Document>();

        public WordApplication()
        {
            Documents = new Documents(this);
            Options = new Options();
            Selection = new Selection(this);
            ActiveWindow = new Window(this);
        }

        public WordApplication Application { get { return this; } }
        public Options Options { get; private set; }
        public Documents Documents { get; private set; }
        public Document ActiveDocument { get; internal set; }
        public Selection Selection { get; private set; }
        public Window ActiveWindow { get; private set; }
        public int WindowState { get; set; }
        public int Top { get; set; }

        /// <summary>Showing Word writes every document opened from a file back to it for the user to read.</summary>
        public bool Visible
        {
            get { return _visible; }
            set
            {
                _visible = value;
                if (value) WriteAll();
            }
        }

        public float InchesToPoints(float Inches)
        {
            return Inches * 72f;
        }

        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            // Word's Quit also shuts the application down. Here it only closes the open documents,
            // each through Close with the same SaveChanges, and the application object stays in
            // use.
            foreach (Document doc in OpenDocuments.ToList()) doc.Close(SaveChanges);
        }

        internal void WriteAll()
        {
            foreach (Document doc in OpenDocuments)
                if (doc.FullName != null) doc.WriteTo(doc.FullName);
        }
    }

    public class Options
    {
        public bool AllowReadingMode { get; set; } = true;
    }

    public class Documents
    {
        private readonly WordApplication _app;
        internal Documents(WordApplication app) { _app = app; }

        public Document Open(string FileName)
        {
            var ms = new MemoryStream();
            // A missing file raises FileNotFoundException here, where Word raises a COM error.
            byte[] bytes = File.ReadAllBytes(FileName);
            ms.Write(bytes, 0, bytes.Length);
            return Activate(new Document(_app, WordprocessingDocument.Open(ms, true), FileName));
        }

        public Document Add()
        {
            var ms = new MemoryStream();
            // The new package gets only a main part holding one empty paragraph, with no styles or
            // settings parts, unlike Word, which bases a new document on the Normal template.
            WordprocessingDocument package = WordprocessingDocument.Create(ms, WordprocessingDocumentType.Document);
            package.AddMainDocumentPart().Document = new DocumentFormat.OpenXml.Wordprocessing.Document(new Body(new Paragraph()));
            return Activate(new Document(_app, package, null));
        }

        private Document Activate(Document doc)
        {
            _app.OpenDocuments.Add(doc);
            doc.Activate();
            return doc;
        }
    }

    public class Document
    {
        private readonly WordApplication _app;
        internal readonly WordprocessingDocument Package;

        internal Document(WordApplication app, WordprocessingDocument package, string fullName)
        {
            _app = app;
            Package = package;
            FullName = fullName;
        }

        internal string FullName { get; private set; }
        internal WordApplication App { get { return _app; } }
        public bool Saved { get; set; }

        internal Body Body
        {
            get { return Package.MainDocumentPart.Document.Body; }
        }

        public Bookmark Bookmarks(object Index)
        {
            // A number is taken as a bookmark name here, while Word's Bookmarks collection also
            // accepts an index number.
            string name = Convert.ToString(Index);
            BookmarkStart start = Body.Descendants<BookmarkStart>()
                .FirstOrDefault(b => string.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase));
            if (start == null) throw new COMException("The requested member of the collection does not exist.");
            return new Bookmark(_app, this, start);
        }

        public Range Content
        {
            get { return new Range(this); }
        }

        /// <summary>Makes this the active document, with the insertion point at its start.</summary>
        public void Activate()
        {
            _app.ActiveDocument = this;
            _app.Selection.MoveToStart(Body.Descendants<Paragraph>().FirstOrDefault());
        }

        public void CheckSpelling()
        {
            foreach (Text text in Body.Descendants<Text>())
                text.Text = Spelling.Correct(text.Text);
        }

        /// <summary>SaveChanges wdSaveChanges (-1) writes the document first; 0 drops the changes.</summary>
        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            // Any other value drops the changes without asking, including an omitted argument and
            // wdPromptToSaveChanges (-2), where Word prompts the user for -2 and by default.
            // OriginalFormat and RouteDocument are ignored.
            if (SaveChanges != null && Convert.ToInt32(SaveChanges) == -1 && FullName != null) WriteTo(FullName);
            _app.OpenDocuments.Remove(this);
            if (_app.ActiveDocument == this) _app.ActiveDocument = _app.OpenDocuments.LastOrDefault();
            _app.Selection.Clear();
            Package.Dispose();
        }

        /// <summary>Writes the document as .docx content, also over a read-only copy.</summary>
        internal void WriteTo(string path)
        {
            Package.MainDocumentPart.Document.Save();
            var ms = new MemoryStream();
            Package.Clone(ms).Dispose();
            bool readOnly = File.Exists(path) && (File.GetAttributes(path) & FileAttributes.ReadOnly) != 0;
            if (readOnly) File.SetAttributes(path, File.GetAttributes(path) & ~FileAttributes.ReadOnly);
            File.WriteAllBytes(path, ms.ToArray());
            if (readOnly) File.SetAttributes(path, File.GetAttributes(path) | FileAttributes.ReadOnly);
            Saved = true;
        }
    }

    public class Bookmark
    {
        private readonly WordApplication _app;
        private readonly Document _doc;
        private readonly BookmarkStart _start;

        internal Bookmark(WordApplication app, Document doc, BookmarkStart start)
        {
            _app = app; _doc = doc; _start = start;
        }

        public void Select()
        {
            _doc.Activate();
            _app.Selection.MoveTo(_start);
        }
    }

    /// <summary>The whole text of a document, moved through the clipboard as plain text.</summary>
    public class Range
    {
        private readonly Document _doc;
        internal Range(Document doc) { _doc = doc; }

        public void Paste()
        {
            System.Windows.Forms.IDataObject data = System.Windows.Forms.Clipboard.GetDataObject();
            string text = data == null ? null : data.GetData(System.Windows.Forms.DataFormats.Text) as string;
            Body body = _doc.Body;
            body.RemoveAllChildren<Paragraph>();
            body.RemoveAllChildren<Table>();
            SectionProperties section = body.GetFirstChild<SectionProperties>();
            Paragraph last = null;
            foreach (string line in Regex.Split(text ?? string.Empty, "\r\n|\r|\n"))
            {
                last = new Paragraph(new Run(new Text(line) { Space = SpaceProcessingModeValues.Preserve }));
                if (section != null) section.InsertBeforeSelf(last); else body.AppendChild(last);
            }
            _doc.App.Selection.MoveToEnd(last);
        }

        public void Copy()
        {
            // Only the body's top-level paragraphs are joined, so text inside tables is left out,
            // where Word's Copy of the whole content takes the tables too.
            string text = string.Join("\r\n", _doc.Body.Elements<Paragraph>().Select(p => p.InnerText));
            System.Windows.Forms.Clipboard.SetDataObject(text, true);
        }
    }

    /// <summary>The insertion point: a paragraph and the element the next text goes after.</summary>
    public class Selection
    {
        private readonly WordApplication _app;
        private Paragraph _para;
        private OpenXmlElement _after;
        private List<Run> _replace = new List<Run>();

        internal Selection(WordApplication app)
        {
            _app = app;
            ParagraphFormat = new ParagraphFormat(this);
            Rows = new Rows(this);
        }

        public ParagraphFormat ParagraphFormat { get; private set; }
        public Rows Rows { get; private set; }

        internal Paragraph Paragraph
        {
            get
            {
                if (_para == null) throw new COMException("The selection is not in the document.");
                return _para;
            }
        }

        internal void Clear()
        {
            _para = null; _after = null; _replace.Clear();
        }

        /// <summary>What must be wdGoToBookmark (-1); Name is the bookmark.</summary>
        public void GoTo(object What = null, object Which = null, object Count = null, object Name = null)
        {
            if (What == null || Convert.ToInt32(What) != -1) throw new NotSupportedException("Only GoTo a bookmark (What:=-1) is supported.");
            _app.ActiveDocument.Bookmarks(Name).Select();
        }

        internal void MoveTo(BookmarkStart start)
        {
            Clear();
            _para = start.Parent as Paragraph;
            if (_para != null)
            {
                _after = start;
                // A bookmark that encloses text is selected whole: typing replaces that text.
                // At an empty one, typing goes in after it, before what was typed there earlier.
                for (OpenXmlElement e = start.NextSibling(); e != null; e = e.NextSibling())
                {
                    if (e is BookmarkEnd && ((BookmarkEnd)e).Id == start.Id)
                    {
                        if (_replace.Count == 0) _after = e;
                        break;
                    }
                    if (e is Run) _replace.Add((Run)e);
                }
            }
            else
            {
                // A bookmark outside a paragraph (e.g. around a table row): the next paragraph.
                bool seen = false;
                foreach (OpenXmlElement e in start.Ancestors<Body>().First().Descendants())
                {
                    if (e == start) seen = true;
                    else if (seen && e is Paragraph) { MoveToEnd((Paragraph)e); break; }
                }
            }
        }

        internal void MoveToStart(Paragraph para)
        {
            Clear();
            _para = para;
        }

        internal void MoveToEnd(Paragraph para)
        {
            _para = para;
            _after = para.ChildElements.LastOrDefault(e => !(e is ParagraphProperties));
            _replace.Clear();
        }

        public void TypeText(object Text)
        {
            Paragraph para = Paragraph;
            foreach (Run old in _replace) old.Remove();
            _replace.Clear();
            Run previous = _after as Run ?? (_after == null ? null : _after.ElementsBefore().OfType<Run>().LastOrDefault());
            var run = new Run();
            if (previous != null && previous.RunProperties != null) run.RunProperties = (RunProperties)previous.RunProperties.CloneNode(true);
            // Each line break becomes a Break inside the same run and paragraph here, while Word's
            // TypeText starts a new paragraph at a carriage return.
            string[] lines = Regex.Split(Convert.ToString(Text) ?? string.Empty, "\r\n|\r|\n");
            for (int i = 0; i < lines.Length; i++)
            {
                if (i > 0) run.AppendChild(new Break());
                string[] parts = lines[i].Split('\t');
                for (int j = 0; j < parts.Length; j++)
                {
                    if (j > 0) run.AppendChild(new TabChar());
                    run.AppendChild(new Text(parts[j]) { Space = SpaceProcessingModeValues.Preserve });
                }
            }
            if (_after != null) _after.InsertAfterSelf(run);
            else if (para.ParagraphProperties != null) para.ParagraphProperties.InsertAfterSelf(run);
            else para.PrependChild(run);
            _after = run;
        }

        /// <summary>Adds empty rows below the row of the selection and moves into the first cell of the first one.</summary>
        public void InsertRowsBelow(object NumRows = null)
        {
            TableRow row = CurrentRow();
            int count = NumRows == null ? 1 : Convert.ToInt32(NumRows);
            TableRow first = null;
            for (int i = 0; i < count; i++)
            {
                var copy = (TableRow)row.CloneNode(true);
                foreach (OpenXmlElement e in copy.Descendants().Where(d => d is Run || d is BookmarkStart || d is BookmarkEnd).ToList())
                    e.Remove();
                foreach (TableCell cell in copy.Elements<TableCell>())
                    if (!cell.Elements<Paragraph>().Any()) cell.AppendChild(new Paragraph());
                row.InsertAfterSelf(copy);
                row = copy;
                if (first == null) first = copy;
            }
            // The selection ends as an insertion point in the first new cell, where Word selects
            // the inserted rows.
            MoveToEnd(first.Elements<TableCell>().First().Elements<Paragraph>().First());
        }

        /// <summary>In a table, each step moves into the next cell (the next row's first cell after the last).</summary>
        public void MoveRight(object Unit = null, object Count = null, object Extend = null)
        {
            // Unit and Extend are ignored. In a table each step is one cell, as wdCell would give.
            // Outside a table a step is one child element of the paragraph, not one character as
            // with Word's wdCharacter, and the selection never extends.
            int count = Count == null ? 1 : Convert.ToInt32(Count);
            for (int i = 0; i < count; i++)
            {
                TableCell cell = Paragraph.Ancestors<TableCell>().FirstOrDefault();
                if (cell == null)
                {
                    OpenXmlElement next = _after == null ? Paragraph.Elements<Run>().FirstOrDefault() : _after.NextSibling();
                    if (next != null) _after = next;
                    continue;
                }
                TableCell target = cell.NextSibling<TableCell>();
                if (target == null)
                {
                    TableRow nextRow = cell.Ancestors<TableRow>().First().NextSibling<TableRow>();
                    target = nextRow == null ? null : nextRow.Elements<TableCell>().FirstOrDefault();
                }
                if (target == null) return;
                MoveToEnd(target.Elements<Paragraph>().First());
            }
        }

        internal TableRow CurrentRow()
        {
            TableRow row = Paragraph.Ancestors<TableRow>().FirstOrDefault();
            if (row == null) throw new COMException("This method or property is not available because the object refers to a table.");
            return row;
        }

        /// <summary>Removes the selection's table row and moves into what followed it.</summary>
        internal void DeleteRow()
        {
            TableRow row = CurrentRow();
            TableRow next = row.NextSibling<TableRow>();
            Table table = row.Ancestors<Table>().First();
            Paragraph following = table.NextSibling() as Paragraph;
            row.Remove();
            if (!table.Elements<TableRow>().Any()) table.Remove();
            if (next != null) MoveToEnd(next.Elements<TableCell>().First().Elements<Paragraph>().First());
            else if (following != null) MoveToStart(following);
            else Clear();
        }
    }

    public class Rows
    {
        private readonly Selection _selection;
        internal Rows(Selection selection) { _selection = selection; }

        public void Delete()
        {
            _selection.DeleteRow();
        }
    }

    public class ParagraphFormat
    {
        internal ParagraphFormat(Selection selection) { TabStops = new TabStops(selection); }

        public TabStops TabStops { get; private set; }
    }

    /// <summary>Tab stops of the selection's paragraph: Position in points, Alignment wdAlignTab*, Leader wdTabLeader*.</summary>
    public class TabStops
    {
        private readonly Selection _selection;
        internal TabStops(Selection selection) { _selection = selection; }

        public void ClearAll()
        {
            ParagraphProperties props = _selection.Paragraph.ParagraphProperties;
            if (props != null) props.Tabs = null;
        }

        public void Add(float Position, object Alignment = null, object Leader = null)
        {
            Paragraph para = _selection.Paragraph;
            if (para.ParagraphProperties == null) para.ParagraphProperties = new ParagraphProperties();
            if (para.ParagraphProperties.Tabs == null) para.ParagraphProperties.Tabs = new Tabs();
            int align = Alignment == null ? 0 : Convert.ToInt32(Alignment);
            int leader = Leader == null ? 0 : Convert.ToInt32(Leader);
            para.ParagraphProperties.Tabs.AppendChild(new TabStop
            {
                Position = (int)Math.Round(Position * 20),
                Val = align == 1 ? TabStopValues.Center : align == 2 ? TabStopValues.Right : align == 3 ? TabStopValues.Decimal : align == 4 ? TabStopValues.Bar : TabStopValues.Left,
                Leader = leader == 1 ? TabStopLeaderCharValues.Dot : leader == 2 ? TabStopLeaderCharValues.Hyphen : leader == 3 ? TabStopLeaderCharValues.Underscore : leader == 4 ? TabStopLeaderCharValues.Heavy : leader == 5 ? TabStopLeaderCharValues.MiddleDot : TabStopLeaderCharValues.None,
            });
        }
    }

    /// <summary>ActiveWindow: showing it writes the documents; its view is never split.</summary>
    public class Window
    {
        private readonly WordApplication _app;
        private bool _visible;

        internal Window(WordApplication app)
        {
            _app = app;
            View = new View();
            ActivePane = new Pane(View);
        }

        public View View { get; private set; }
        public Pane ActivePane { get; private set; }

        public bool Visible
        {
            get { return _visible; }
            set
            {
                _visible = value;
                if (value) _app.WriteAll();
            }
        }
    }

    public class Pane
    {
        internal Pane(View view) { View = view; }
        public View View { get; private set; }
    }

    /// <summary>SplitSpecial wdPaneNone (0); Type such as wdPrintView (3).</summary>
    public class View
    {
        public int SplitSpecial { get { return 0; } }
        public int Type { get; set; } = 3;
    }

    internal static class Spelling
    {
        private const string Dictionary = "/usr/share/hunspell/en_US.dic";
        private static WordList _words;
        private static readonly Regex Word = new Regex(@"[A-Za-z]+(?:'[A-Za-z]+)*");

        internal static string Correct(string text)
        {
            if (_words == null) _words = WordList.CreateFromFiles(Dictionary);
            return Word.Replace(text, m =>
            {
                if (_words.Check(m.Value)) return m.Value;
                string first = _words.Suggest(m.Value).FirstOrDefault();
                return first ?? m.Value;
            });
        }
    }
}
