// Stand-in for the CredentialManagement package over the Windows credential store, which this
// machine lacks: each credential is kept as a file of the user's, under
// ~/.local/share/CredentialStore (LocalApplicationData), named after its target.
using System;
using System.IO;

namespace CredentialManagement
{
	public enum PersistanceType
	{
		Session = 1,
		LocalComputer = 2,
		Enterprise = 3
	}

	public class Credential
	{
		public string Target { get; set; }
		public string Username { get; set; }
		public string Password { get; set; }
		public PersistanceType PersistanceType { get; set; } = PersistanceType.LocalComputer;

		private string FilePath
		{
			get
			{
				string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CredentialStore");
				Directory.CreateDirectory(folder);
				return Path.Combine(folder, Uri.EscapeDataString(Target));
			}
		}

		public bool Load()
		{
			if (!File.Exists(FilePath))
				return false;
			string[] lines = File.ReadAllLines(FilePath);
			Username = lines[0];
			Password = lines.Length > 1 ? lines[1] : "";
			return true;
		}

		public bool Save()
		{
			File.WriteAllLines(FilePath, new[] { Username ?? "", Password ?? "" });
			return true;
		}

		public bool Delete()
		{
			if (!File.Exists(FilePath))
				return false;
			File.Delete(FilePath);
			return true;
		}
	}
}
