// Stand-in for SAP Crystal Reports' runtime (CrystalDecisions.CrystalReports.Engine and
// CrystalDecisions.Windows.Forms), which can't be had here. A ReportDocument takes a report file
// and the table of its data; PrintToPrinter prints the report's name and then the table's rows,
// a line each, on the printer of PrintOptions through System.Drawing.Printing (every page: the
// page range is not read). The viewer only holds its report.
using System;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace CrystalDecisions.CrystalReports.Engine {
	public class PrintOptions {
		public string PrinterName { get; set; } = "";
	}

	public class ReportDocument : IDisposable {
		private string fileName = "";
		private DataTable data = new DataTable();

		public PrintOptions PrintOptions { get; } = new PrintOptions();

		public void Load(string filename) {
			if (!File.Exists(filename)) throw new FileNotFoundException("Report not found", filename);
			fileName = filename;
		}

		public void SetDataSource(DataTable dataTable) {
			data = dataTable;
		}

		public void PrintToPrinter(int nCopies, bool collated, int startPageN, int endPageN) {
			var lines = new[] { Path.GetFileNameWithoutExtension(fileName) }
				.Concat(data.Rows.Cast<DataRow>().Select(r => string.Join("\t", r.ItemArray))).ToList();
			int next = 0;
			using (var document = new PrintDocument())
			using (var font = new Font(FontFamily.GenericMonospace, 9)) {
				document.PrinterSettings.PrinterName = PrintOptions.PrinterName;
				document.PrinterSettings.Copies = (short)nCopies;
				document.PrinterSettings.Collate = collated;
				document.PrintPage += (sender, e) => {
					float y = e.MarginBounds.Top;
					for (; next < lines.Count && y + font.Height <= e.MarginBounds.Bottom; next++, y += font.Height)
						e.Graphics.DrawString(lines[next], font, Brushes.Black, e.MarginBounds.Left, y);
					e.HasMorePages = next < lines.Count;
				};
				document.Print();
			}
		}

		public void Dispose() {
		}
	}
}

namespace CrystalDecisions.Windows.Forms {
	public class CrystalReportViewer : Control {
		public object ReportSource { get; set; }
	}
}
