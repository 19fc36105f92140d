// Stand-in for Microsoft Excel's interop types (Microsoft.Office.Interop.Excel): Excel cannot run
// here, so this holds an in-memory Excel with only the members that the suite's code calls.
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
	[ProgId("Excel.Application")]
	public class Application
	{
		public Application()
		{
			Workbooks = new Workbooks(this);
		}

		public int Hwnd { get; set; }

		public Workbooks Workbooks { get; }
	}

	public class Workbooks : List<Workbook>
	{
		private readonly Application application;

		public Workbooks(Application application)
		{
			this.application = application;
		}

		public Workbook Add()
		{
			var book = new Workbook(application);
			base.Add(book);
			return book;
		}
	}

	public class Workbook
	{
		public Workbook(Application application)
		{
			Application = application;
		}

		public Application Application { get; }
	}
}
