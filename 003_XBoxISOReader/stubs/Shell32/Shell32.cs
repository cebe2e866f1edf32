// Stand-in for the COM automation of the Windows shell (Shell32), which is not on Linux: only
// what MainWindow.browseForFolder calls. BrowseForFolder lets the user choose a folder with the
// FolderBrowserDialog of Mono's WinForms; a folder's item carries its path in the Windows
// shell's form, with backslashes (MONO_IOMAP=all lets the program use them).
using System.Windows.Forms;

namespace Shell32 {
	public interface Shell {
		Folder BrowseForFolder(int Hwnd, string Title, int Options, object RootFolder);
	}

	public class ShellClass : Shell {
		/// <summary>The chosen folder, or null when the dialog is cancelled.</summary>
		public Folder BrowseForFolder(int Hwnd, string Title, int Options, object RootFolder) {
			using (FolderBrowserDialog dialog = new FolderBrowserDialog()) {
				dialog.Description = Title;
				if (dialog.ShowDialog() != DialogResult.OK)
					return null;
				return new Folder(dialog.SelectedPath);
			}
		}
	}

	public interface Folder2 {
		FolderItem Self { get; }
	}

	public class Folder : Folder2 {
		string path;

		public Folder(string path) {
			this.path = path;
		}

		/// <summary>The folder itself as an item.</summary>
		public FolderItem Self {
			get { return new FolderItem(path); }
		}
	}

	public class FolderItem {
		string path;

		public FolderItem(string path) {
			this.path = path;
		}

		public string Path {
			get { return path.Replace('/', '\\'); }
		}
	}
}
