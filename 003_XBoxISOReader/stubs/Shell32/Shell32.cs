// Stand-in for the COM automation of the Windows shell (Shell32), which is not on Linux: only
// what MainWindow.browseForFolder calls. BrowseForFolder lets the user choose a folder with the
// FolderBrowserDialog of Mono's WinForms; a folder's items carry their paths in the Windows
// shell's form, with backslashes (MONO_IOMAP=all lets the program use them).
using System.IO;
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

	public class Folder {
		string path;

		public Folder(string path) {
			this.path = path;
		}

		public FolderItems Items() {
			return new FolderItems(Directory.GetFileSystemEntries(path));
		}
	}

	public class FolderItems {
		string[] paths;

		public FolderItems(string[] paths) {
			this.paths = paths;
		}

		/// <summary>The item at that index, or null past the end.</summary>
		public object Item(object index) {
			int i = (int)index;
			return i < paths.Length ? new FolderItem(paths[i]) : null;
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
