// Stand-in for Microsoft Office Excel as the displays program (027 MelriZa) drives it for its instant snapshot into a
// template: Application (ProgId "Excel.Application"), Workbooks.Open, a workbook's Sheets, a sheet's named ranges
// (Range(name).Value) and SaveAs. There is no Excel here: a template is a text file of named cells, one per line,
// "name" or "name<TAB>value"; its one sheet knows those names (another name is refused, as a sheet without that name
// refuses it); SaveAs writes every named cell as "name<TAB>value", in the template's order.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>One named cell.</summary>
    public class Range
    {
        public string Name { get; }
        public object Value { get; set; }
        internal Range(string name, object value) { Name = name; Value = value; }
        public object Value2 { get => Value; set => Value = value; }
    }

    /// <summary>A sheet: its named cells.</summary>
    public class Worksheet
    {
        internal readonly List<Range> Cells = new List<Range>();
        public string Name { get; set; } = "Sheet1";

        public Range get_Range(object name) => Range(name);

        /// <summary>The cell of the given name; a name the sheet does not define is refused.</summary>
        public Range Range(object name)
        {
            string key = Convert.ToString(name);
            Range r = Cells.FirstOrDefault(c => string.Equals(c.Name, key, StringComparison.OrdinalIgnoreCase));
            if (r == null) throw new COMException("The name '" + key + "' is not defined in sheet " + Name + ".");
            return r;
        }
    }

    public class Sheets : IEnumerable<Worksheet>
    {
        private readonly List<Worksheet> list;
        internal Sheets(List<Worksheet> list) { this.list = list; }
        public int Count => list.Count;
        /// <summary>A sheet by its 1-based index or its name.</summary>
        public Worksheet this[object index] => index is string s ? list.First(w => w.Name == s) : list[Convert.ToInt32(index) - 1];
        public IEnumerator<Worksheet> GetEnumerator() => list.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A workbook opened from a template.</summary>
    public class Workbook
    {
        private readonly List<Worksheet> sheets = new List<Worksheet>();
        internal Workbook(string fileName)
        {
            FullName = fileName;
            var sheet = new Worksheet();
            foreach (string line in File.ReadAllLines(fileName))
            {
                if (line.Trim() == "") continue;
                string[] parts = line.Split(new[] { '\t' }, 2);
                sheet.Cells.Add(new Range(parts[0].Trim(), parts.Length > 1 ? parts[1] : ""));
            }
            sheets.Add(sheet);
        }

        public string FullName { get; private set; }
        public Sheets Sheets => new Sheets(sheets);
        public Sheets Worksheets => Sheets;

        /// <summary>Writes the named cells of every sheet, one "name&lt;TAB&gt;value" line each.</summary>
        public void SaveAs(object fileName)
        {
            string path = Convert.ToString(fileName);
            var text = new StringBuilder();
            foreach (Worksheet w in sheets)
                foreach (Range r in w.Cells) text.Append(r.Name).Append('\t').Append(Convert.ToString(r.Value)).Append("\r\n");
            File.WriteAllText(path, text.ToString());
            FullName = path;
        }

        public void Close(object saveChanges = null) { }
    }

    public class Workbooks
    {
        private readonly List<Workbook> open = new List<Workbook>();
        public int Count => open.Count;
        public Workbook Open(string fileName) { var w = new Workbook(fileName); open.Add(w); return w; }
    }

    /// <summary>The application object a program creates as Excel.Application.</summary>
    [ComVisible(true), ProgId("Excel.Application")]
    public class Application
    {
        public Workbooks Workbooks { get; } = new Workbooks();
        public bool Visible { get; set; }
        public void Quit() { }
    }
}
