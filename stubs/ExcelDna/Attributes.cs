// Stand-in for Excel-DNA's ExcelDna.Integration (not served by any registry): the attributes that mark
// the add-in's worksheet functions, their arguments and its macros. A host finds the exports by
// reflection over these attributes and reads the settings the add-in gives them.
using System;

namespace ExcelDna.Integration
{
	[AttributeUsage(AttributeTargets.Method)]
	public class ExcelFunctionAttribute : Attribute
	{
		public string Name { get; set; }
		public string Description { get; set; }
		public string HelpTopic { get; set; }
		public bool IsVolatile { get; set; }
		public bool IsHidden { get; set; }
		public bool IsThreadSafe { get; set; }
		public bool IsMacroType { get; set; }
	}

	[AttributeUsage(AttributeTargets.Parameter)]
	public class ExcelArgumentAttribute : Attribute
	{
		public string Name { get; set; }
		public string Description { get; set; }
		public bool AllowReference { get; set; }
	}

	[AttributeUsage(AttributeTargets.Method)]
	public class ExcelCommandAttribute : Attribute
	{
	}
}
