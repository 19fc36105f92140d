/*
 * Runs two static SetupSettings install steps against throwaway state. The first copies a staged
 * Xla folder over a user folder inside a unique temp directory, and the test checks that the new
 * files win, a template.zip appears in the destination and the staged folder is removed. The
 * second registers the add-in in an Excel Options registry key under a random Office version, and
 * the test checks that the call fails while the key is absent and that registering again reuses
 * the entry it already took.
 */
using System;
using System.IO;
using Lantetix.Excel.Common.Business;
using Microsoft.Win32;
using Xunit;

namespace Lantetix.Tools.Tests
{
	// The install steps that InstallationMonitor runs once Excel has closed.
	public class InstallTests
	{
		[Fact]
		public void XlaFolderIsCopiedWithATemplateBackupAndTheStagedFolderRemoved()
		{
			// A GUID-named root keeps parallel or repeated runs from sharing folders.
			string root = Path.Combine(Path.GetTempPath(), "install-test-" + Guid.NewGuid().ToString("N"));
			string source = Path.Combine(root, "staged", "Xla");
			string destiny = Path.Combine(root, "user", "Xla");
			Directory.CreateDirectory(Path.Combine(source, "template"));
			File.WriteAllText(Path.Combine(source, "EfFull.xla"), "new");
			File.WriteAllText(Path.Combine(source, "template", "t.xlt"), "new template");
			// The destination is pre-filled with "old" versions so the assertions can tell
			// overwritten files from leftovers.
			Directory.CreateDirectory(Path.Combine(destiny, "template"));
			File.WriteAllText(Path.Combine(destiny, "EfFull.xla"), "old");
			File.WriteAllText(Path.Combine(destiny, "template", "t.xlt"), "old template");

			Assert.True(SetupSettings.UserInstallCopyXLAandTools(source, destiny));

			Assert.Equal("new", File.ReadAllText(Path.Combine(destiny, "EfFull.xla")));
			Assert.Equal("new template", File.ReadAllText(Path.Combine(destiny, "template", "t.xlt")));
			// Only the archive's existence is checked, not what it holds.
			Assert.True(File.Exists(Path.Combine(destiny, "template.zip")));
			Assert.False(Directory.Exists(source));
		}

		[Fact]
		public void ExcelOpensTheAddInFromTheNextFreeOpenEntry()
		{
			// A 99.x version, with x from 0 to 999, gives a key path that this test alone creates
			// and removes.
			string version = "99." + new Random().Next(1000);
			string keyPath = $@"Software\Microsoft\Office\{version}\Excel\Options";
			// Before the Options key exists, the insert reports failure.
			Assert.False(SetupSettings.InsertToExcelOpenRegistry("/x/EfFull.xla", "EfFull.xla", version));

			using (RegistryKey key = Registry.CurrentUser.CreateSubKey(keyPath))
			{
				// Two other add-ins occupy OPEN and OPEN1, so the next free entry is OPEN2; values
				// are stored wrapped in quotes.
				key.SetValue("OPEN", "\"/other/Tool.xla\"");
				key.SetValue("OPEN1", "\"/other/Second.xla\"");
			}
			try
			{
				Assert.True(SetupSettings.InsertToExcelOpenRegistry("/old/EfFull.xla", "EfFull.xla", version));
				// The asserts below require this second call to rewrite OPEN2 with the new path
				// instead of adding OPEN3, leaving three value names.
				Assert.True(SetupSettings.InsertToExcelOpenRegistry("/new/EfFull.xla", "EfFull.xla", version));
				using (RegistryKey key = Registry.CurrentUser.OpenSubKey(keyPath))
				{
					Assert.Equal("\"/new/EfFull.xla\"", key.GetValue("OPEN2"));
					Assert.Equal("\"/other/Tool.xla\"", key.GetValue("OPEN"));
					Assert.Equal(3, key.GetValueNames().Length);
				}
			}
			finally
			{
				// Deleting from the version key down removes Excel\Options with it, even when an
				// assert failed.
				Registry.CurrentUser.DeleteSubKeyTree($@"Software\Microsoft\Office\{version}");
			}
		}
	}
}
