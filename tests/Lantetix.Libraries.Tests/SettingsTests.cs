/*
 * Checks how RegEfFull reads and writes settings under the EfFull key of the current user's
 * registry, the fallbacks it applies to empty or invalid text, and the folders and run mode that
 * AppFolder works out. Each test stores text through a setter and then checks what the typed
 * getter makes of it. The tests change the real registry and temp folders; of these, only the
 * Cache folder is restored.
 */
using System.IO;
using Lantetix.Excel.Common.Business;
using Microsoft.Win32;
using Xunit;

namespace Lantetix.Libraries.Tests
{
	public class SettingsTests
	{
		/// <summary>
		/// This is the key under which VB's SaveSetting stores values for the EfFull application,
		/// so the test can open it and read the stored values directly.
		/// </summary>
		private const string Base = @"Software\VB and VBA Program Settings\EfFull\";

		[Fact]
		public void SettingsLiveInTheEfFullKeyThatVbAndTheWrapperRead()
		{
			RegEfFull.SetProxyValue("proxyType", "2");
			RegEfFull.SetLantetixValue("lantetix_port", "9000");
			// Proxy values live in the Proxy subkey; opening it directly confirms the stored text.
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Base + "Proxy"))
				Assert.Equal("2", key.GetValue("proxyType"));
			Assert.Equal(2, RegEfFull.GetProxyType());
			Assert.Equal("9000", RegEfFull.GetLantetixValue("lantetix_port"));

			// An empty proxy type reads as 0, and an unknown setting reads as empty text, not
			// null.
			RegEfFull.SetProxyValue("proxyType", "");
			Assert.Equal(0, RegEfFull.GetProxyType());
			Assert.Equal("", RegEfFull.GetSettingValue("NoSuchSettingEver"));
		}

		[Fact]
		public void FlagsAndDefaultsFollowTheStoredText()
		{
			RegEfFull.SetSettingValue("EfPartner", "Lantetix");
			Assert.True(RegEfFull.isLantetixPartner());
			RegEfFull.SetSettingValue("EfPartner", "NO");
			Assert.False(RegEfFull.isLantetixPartner());

			// yes reads as true and NO as false.
			RegEfFull.SetSettingValue("EfDisableRTDPanel", "yes");
			Assert.True(RegEfFull.DisableIDPManager());
			RegEfFull.SetSettingValue("EfDisableRTDPanel", "NO");
			Assert.False(RegEfFull.DisableIDPManager());

			// Empty values fall back to NA for display errors and REF for the currency; a stored
			// currency takes precedence over the fallback.
			RegEfFull.SetSettingValue("FmDisplayError", "");
			RegEfFull.SetSettingValue("FmCurrency", "");
			Assert.Equal("NA", RegEfFull.GetDefaultDisplayError());
			Assert.Equal("REF", RegEfFull.GetDefaultCurrency());
			RegEfFull.SetSettingValue("FmCurrency", "EUR");
			Assert.Equal("EUR", RegEfFull.GetDefaultCurrency());

			// An unparsable port yields the default 50505; with false the stored text is left as
			// it is, and with true it is overwritten with the default.
			RegEfFull.SetSettingValue("IDPSocketPort", "not a port");
			Assert.Equal(50505, RegEfFull.GetIDPSocketPort(false));
			Assert.Equal("not a port", RegEfFull.GetSettingValue("IDPSocketPort"));
			Assert.Equal(50505, RegEfFull.GetIDPSocketPort(true));
			Assert.Equal("50505", RegEfFull.GetSettingValue("IDPSocketPort"));
		}

		[Fact]
		public void JobFilesAndAnswersShareTheFoldersOfTheirReaders()
		{
			// 004 writes job files where FenraLin watches; FenraLin answers where the add-in reads.
			Assert.Equal(AppFolder.getFolder(AppFolder.folderTags.indir), AppFolder.getFolder(AppFolder.folderTags.json_IfEngine));
			// Log files share the Temp folder.
			Assert.Equal(AppFolder.getFolder(AppFolder.folderTags.log), AppFolder.getFolder(AppFolder.folderTags.Temp));
			Assert.True(Directory.Exists(AppFolder.getFolder(AppFolder.folderTags.indir)));

			string elsewhere = Path.Combine(Path.GetTempPath(), "lantetix-cache-test");
			string before = AppFolder.getFolder(AppFolder.folderTags.Cache);
			// setFolder creates a missing folder, as the Directory.Exists check shows; the
			// previous path is put back in finally.
			AppFolder.setFolder(AppFolder.folderTags.Cache, elsewhere);
			try
			{
				Assert.Equal(elsewhere, AppFolder.getFolder(AppFolder.folderTags.Cache));
				Assert.True(Directory.Exists(elsewhere));
			}
			finally
			{
				AppFolder.setFolder(AppFolder.folderTags.Cache, before);
			}
		}

		[Fact]
		public void EngineModeIsReadFromTheFolderItStartsIn()
		{
			// An app-1.2.3 folder under a root that holds Update.exe reads as Squirrel mode, while
			// the root itself reads as Dev.
			string root = Path.Combine(Path.GetTempPath(), "lantetix-squirrel-test");
			string app = Path.Combine(root, "app-1.2.3");
			Directory.CreateDirectory(app);
			File.WriteAllText(Path.Combine(root, "Update.exe"), "");
			AppFolder.CheckInEnignePath(app);
			Assert.Equal(AppFolder.ExeMode.Squirrel, AppFolder.ContextExeMode);
			AppFolder.CheckInEnignePath(root);
			Assert.Equal(AppFolder.ExeMode.Dev, AppFolder.ContextExeMode);
		}
	}
}
