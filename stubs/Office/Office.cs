// Stand-in for the Office shared types (office.dll, Microsoft.Office.Core): the shape types and the
// COM add-ins of the host, with only the members that the suite's code calls.
using System.Collections;
using System.Collections.Generic;

namespace Microsoft.Office.Core
{
	public enum MsoShapeType
	{
		msoFormControl = 8
	}

	/// <summary>
	/// The host's COM add-ins. There is no COM here, so no COM add-in is ever connected and the list
	/// stays empty.
	/// </summary>
	public class COMAddIns : IEnumerable
	{
		private readonly List<COMAddIn> items = new List<COMAddIn>();

		/// <summary>
		/// Reads the list of COM add-ins again; there is no registry of them to read here.
		/// </summary>
		public void Update()
		{
		}

		public IEnumerator GetEnumerator()
		{
			return items.ToArray().GetEnumerator();
		}
	}

	public class COMAddIn
	{
		private COMAddIn()
		{
		}

		public string Description { get; set; }

		public bool Connect { get; set; }
	}
}
