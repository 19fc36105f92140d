/*
 * Fills a company-details panel with metadata looked up by company code. Callers go through
 * updateData, which first resets every field with ClearData and then fills the fields with
 * SetData. This keeps values from a previous company from lingering and rebuilds the FYE title
 * from its fixed prefix each time. getName turns source and template codes into display names.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Lantetix.Excel.Common.Utils;
using WelnoFen;
using log4net;

namespace MiriNia.View
{
	/// <summary>
	/// Interaction logic for CompanyInfo.xaml
	/// </summary>
	public partial class CompanyInfo : UserControl
	{
		private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
		public CompanyInfo()
		{
			InitializeComponent();                 
		}

		public void updateData(string companyCode=null)
		{
			// ClearData must run first: SetData appends to FYETitle, so without the reset the
			// suffix would pile up, e.g. "LAST FYE (S&P)(S&P)".
			ClearData();
			SetData(companyCode);
		}

		private void ClearData()
		{
			ISIN_value.Text = string.Empty;
			FYETitle.Text = "LAST FYE ";
			FYEValue.Text = string.Empty;
            Fundamental_Source_value.Text = string.Empty;
            Fundamental_Template_value.Text = string.Empty;
            Estimates_Source_value.Text = string.Empty;
            Estimates_Template_value.Text = string.Empty;
        }

		public void SetData(string companyCode)
		{
			// When IsNotEmpty rejects the code nothing is written, so the fields keep what
			// ClearData left.
			if (companyCode.IsNotEmpty())
			{
				try
				{
					var validationResultcompanyCode = CompanyLookUp.getCompanyMeta(companyCode);
                    if (validationResultcompanyCode != null)
                    {
						// Uses the ISIN on the metadata itself and falls back to the one in
						// InstrumentData only when that is null.
						ISIN_value.Text = validationResultcompanyCode.Isin != null ? validationResultcompanyCode.Isin : validationResultcompanyCode.InstrumentData.Isin;
						// E.g. fundamentalSource "SNP" makes the title "LAST FYE (S&P)"; an
						// unmapped code yields "LAST FYE ()".
						FYETitle.Text += "(" + getName(validationResultcompanyCode.fundamentalSource) + ")";
						FYEValue.Text = validationResultcompanyCode.FundamentalFYE;
						Fundamental_Source_value.Text = getName(validationResultcompanyCode.fundamentalSource);
						Fundamental_Template_value.Text = getName(validationResultcompanyCode.fundamentalTemplate);
						Estimates_Source_value.Text = getName(validationResultcompanyCode.EstimatesSource);
						Estimates_Template_value.Text = getName(validationResultcompanyCode.EstimatesTemplate);
                    }
                    else
                    {
						// No metadata for the code: the value fields show #N/A, while FYETitle
						// keeps its bare prefix.
						ISIN_value.Text = "#N/A";
						FYEValue.Text = "#N/A";
                        Fundamental_Source_value.Text = "#N/A";
                        Fundamental_Template_value.Text = "#N/A";
                        Estimates_Source_value.Text = "#N/A";
                        Estimates_Template_value.Text = "#N/A";
					}
					
				}
				catch (Exception ex)
				{
					// Errors are logged and swallowed, so fields set before the failure stay
					// filled and the rest stay as ClearData left them.
					log.Error("SetData", ex);
				}
			}
		}

		/// <summary>
		/// Maps a source or template code to its display name. Any other code, null included,
		/// returns the empty string because the switch has no default.
		/// </summary>
		internal string getName(String element)
		{
			String name = String.Empty;
			switch (element)
			{
				case "SNP":
					name = "S&P";
					break;
				case "MRS":
					name = "MorningStar";
					break;
				case "INQ":
					name = "Lantetix";
					break;
				case "IND":
					name = "Industrial";
					break;
				case "FIN":
					name = "Financial";
					break;
				case "BNK":
					name = "Bank";
					break;
				case "INS":
					name = "Insurance";
					break;
			}

			return name;
		}
	}
}
