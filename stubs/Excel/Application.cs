// Stand-in for Excel, the spreadsheet program that the VB add-in drives late-bound: the application, its
// workbooks and their sheet collections. Only the members the add-in calls; the workbooks are real .xlsx
// packages (EPPlus).
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using OfficeOpenXml;

namespace ExcelStandIn
{
    [ComVisible(true), ProgId("Excel.Application")]
    public class Application
    {
        readonly List<Workbook> open = new List<Workbook>();
        bool visible;

        public Application()
        {
            // Excel keeps the user's regional settings, whatever culture its caller switches to later.
            LocalCulture = CultureInfo.CurrentCulture;
            Workbooks = new Workbooks(this, open);
        }

        internal CultureInfo LocalCulture { get; }

        public Workbooks Workbooks { get; }

        public bool DisplayAlerts { get; set; } = true;

        public string Version => "16.0";

        // Showing Excel hands its workbooks to the user: one made with Workbooks.Add, which has no file
        // yet, is written where Excel keeps unsaved work, <temp>/BookN.xlsx.
        public bool Visible
        {
            get => visible;
            set
            {
                visible = value;
                if (value)
                    foreach (var book in open.Where(b => b.FullName == null))
                        book.Package.SaveAs(new FileInfo(Path.Combine(Path.GetTempPath(), book.Name + ".xlsx")));
            }
        }

        public Worksheet Sheets(object index) => open.Last().Sheets(index);

        // Closes every workbook without saving, as Excel does once its prompts are turned off.
        public void Quit()
        {
            foreach (var book in open) book.Package.Dispose();
            open.Clear();
        }
    }

    public class Workbooks
    {
        readonly Application application;
        readonly List<Workbook> open;
        int made;

        internal Workbooks(Application application, List<Workbook> open)
        {
            this.application = application;
            this.open = open;
        }

        // A new workbook, named Book1, Book2, ... with one empty sheet.
        public Workbook Add()
        {
            var package = new ExcelPackage();
            package.Workbook.Worksheets.Add("Sheet1");
            return Opened(new Workbook(application, package, "Book" + ++made, null));
        }

        public Workbook Open(string Filename)
        {
            var file = new FileInfo(Filename);
            if (!file.Exists) throw new FileNotFoundException("'" + Filename + "' could not be found.", Filename);
            return Opened(new Workbook(application, new ExcelPackage(file), file.Name, file.FullName));
        }

        Workbook Opened(Workbook book)
        {
            open.Add(book);
            return book;
        }
    }

    public class Workbook
    {
        internal Workbook(Application application, ExcelPackage package, string name, string fullName)
        {
            Application = application;
            Package = package;
            Name = name;
            FullName = fullName;
            Worksheets = new Sheets(this);
            Active = package.Workbook.Worksheets.First();
        }

        internal Application Application { get; }
        internal ExcelPackage Package { get; }
        internal ExcelWorksheet Active { get; set; }
        internal string FullName { get; }

        public string Name { get; }

        public Sheets Worksheets { get; }

        public Worksheet Sheets(object index) => Worksheets.Item(index);
    }

    [DefaultMember("Item")]
    public class Sheets : IEnumerable
    {
        readonly Workbook book;

        internal Sheets(Workbook book) => this.book = book;

        ExcelWorksheets All => book.Package.Workbook.Worksheets;

        // Index is the 1-based position of the sheet.
        public Worksheet Item(object index) => new Worksheet(book, All[System.Convert.ToInt32(index)]);

        // A new sheet, named after the next free SheetN, goes before the active sheet and becomes active.
        public Worksheet Add()
        {
            int n = All.Count + 1;
            while (All[$"Sheet{n}"] != null) n++;
            var sheet = All.Add($"Sheet{n}");
            All.MoveBefore(sheet.Name, book.Active.Name);
            book.Active = sheet;
            return new Worksheet(book, sheet);
        }

        // A snapshot, so that sheets can be deleted while the caller walks through them.
        public IEnumerator GetEnumerator() => All.Select(s => new Worksheet(book, s)).ToList().GetEnumerator();
    }
}
