/*
 * Holds one company or instrument entry for a list view, with a flag image built on demand from
 * its Country.
 */
using System;
using System.Windows.Media.Imaging;
using Lantetix.Excel.Common.View.Model;

namespace MiriNia.View
{
	public class ListCompanyViewModel : BaseViewModel
	{
		public string Country { get; set; }
		public string Name { get; set; }
		public string Code { get; set; }
		public string GALSATO_key { get; set; }
		public string Market { get; set; }
		public int Sort { get; set; }
		public string TypeDescription { get; set; }

		/// <summary>
		/// Type of Instrument
		/// Equity, Exchange-Trade-Fund, Warrants...
		/// </summary>
		public string InstrumentType { get; set; }
		public DateTime LastModification { get; set; }

		/// <summary>
		/// A null Country falls back to a generic icon; otherwise the country text goes into the
		/// resource name, so "FR" loads drap_FR.png. A new image is created on every read.
		/// </summary>
		public BitmapImage ImageFlag
		{
			get
			{
				if (Country == null)
				{
					return new BitmapImage(new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/Addin_icon.png",
						UriKind.RelativeOrAbsolute));
				}
				return new BitmapImage(
					new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/drap_" + Country + ".png",
						UriKind.RelativeOrAbsolute));
			}
		}
	}
}
