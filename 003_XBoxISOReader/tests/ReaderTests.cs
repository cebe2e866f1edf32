/*
 * Before each test, builds a small Xbox image in a temporary directory, opens it with ISOFile and
 * reads it with ISOReader into a TreeView. The tests then check the tree, the directory listings,
 * extraction of a file and of a whole directory, and the hex viewer's offsets, and that a file
 * which is no image is refused. xUnit makes a new instance for each test, so each test gets its
 * own directory, which Dispose deletes after closing the image.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Xunit;

namespace XBoxISOReader.Tests {
	public class ReaderTests : IDisposable {
		// The image: root table at sector 33 holding b.txt, with a.bin on its left and sub on its
		// right, and empty (a directory of size 0) right of sub; sub's table at 34 holds inner.txt
		// and deeper, whose table at 35 holds x.bin. File data from sector 36.
		static readonly byte[] aBin = Enumerable.Range(0, 3000).Select(i => (byte)(i * 7)).ToArray();
		static readonly byte[] bTxt = Encoding.ASCII.GetBytes("bee");
		static readonly byte[] inner = Encoding.ASCII.GetBytes("inner text");
		static readonly byte[] xBin = { 1, 2, 3, 4, 5 };
		readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
		readonly ISOFile iso = new ISOFile();
		readonly TreeView tree = new TreeView();

		/// <summary>
		/// Encodes one entry the way DirEntry.read parses it: left and right offsets, sector, size,
		/// attribute byte, name length and name, padded with 0xFF to a multiple of 4 bytes; "b.txt"
		/// takes 14 + 5 = 19 bytes, rounded up to 20, which is 5 units.
		/// </summary>
		static byte[] Entry(int left, int right, int sector, int size, int attributes, string name) {
			byte[] e = new byte[(14 + name.Length + 3) / 4 * 4];
			for (int i = 0; i < e.Length; i++)
				e[i] = 0xFF;
			BitConverter.GetBytes((ushort)left).CopyTo(e, 0);
			BitConverter.GetBytes((ushort)right).CopyTo(e, 2);
			BitConverter.GetBytes(sector).CopyTo(e, 4);
			BitConverter.GetBytes(size).CopyTo(e, 8);
			e[12] = (byte)attributes;
			e[13] = (byte)name.Length;
			Encoding.ASCII.GetBytes(name).CopyTo(e, 14);
			return e;
		}

		/// <summary>
		/// Copies the parts back to back into image, starting at the sector's first byte, with
		/// 2048-byte sectors.
		/// </summary>
		static void Put(byte[] image, int sector, params byte[][] parts) {
			int at = sector * 2048;
			foreach (byte[] part in parts) {
				part.CopyTo(image, at);
				at += part.Length;
			}
		}

		public ReaderTests() {
			byte[] image = new byte[41 * 2048];
			byte[] magic = Encoding.ASCII.GetBytes("MICROSOFT*XBOX*MEDIA");
			// Sector 32 holds the magic, root table sector 33 and size 2048, then zeros, then the
			// magic again in its last 20 bytes, since 20 + 4 + 4 + 2000 = 2028.
			Put(image, 32, magic, BitConverter.GetBytes(33), BitConverter.GetBytes(2048), new byte[1992 + 8], magic);
			// Offsets in 4-byte units: b.txt 0 (5 units), a.bin 5 (5), sub 10 (5), empty 15.
			Put(image, 33, Entry(5, 10, 36, bTxt.Length, 0x20, "b.txt"), Entry(0, 0, 39, aBin.Length, 0x20, "a.bin"),
				Entry(0, 15, 34, 2048, 0x10, "sub"), Entry(0, 0, 0, 0, 0x10, "empty"));
			// Right offset 6 skips inner.txt's 24-byte entry (14 + 9 rounded up) to reach deeper.
			Put(image, 34, Entry(0, 6, 38, inner.Length, 0x20, "inner.txt"), Entry(0, 0, 35, 2048, 0x10, "deeper"));
			Put(image, 35, Entry(0, 0, 37, xBin.Length, 0, "x.bin"));
			Put(image, 36, bTxt);
			Put(image, 37, xBin);
			Put(image, 38, inner);
			Put(image, 39, aBin);
			File.WriteAllBytes(Path.Combine(dir, "test.iso"), image);
			// As MainWindow's File > Open ISO joins them.
			iso.Open(Path.Combine(dir, "test.iso"));
			ISOReader reader = new ISOReader(iso);
			reader.readDirectoryStructure();
			reader.fillTree(tree);
		}

		public void Dispose() {
			iso.Close();
			Directory.Delete(dir, true);
		}

		/// <summary>
		/// Walks slash-separated names down from the root node; an empty path gives the root, and
		/// Single fails on a name that is missing or repeated.
		/// </summary>
		TreeNode Node(string path) {
			TreeNode node = tree.Nodes[0];
			foreach (string name in path.Split(new[] {'/'}, StringSplitOptions.RemoveEmptyEntries))
				node = node.Nodes.Cast<TreeNode>().Single(n => n.Text == name);
			return node;
		}

		ListViewItem[] Items(string path) {
			ListView list = new ListView();
			((DirEntry)Node(path).Tag).listChildren(list);
			return list.Items.Cast<ListViewItem>().ToArray();
		}

		string[] Listing(string path) {
			return Items(path).Select(i => string.Join("|", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))).ToArray();
		}

		[Fact]
		public void TreeHoldsTheDirectoriesAndListingsTheirEntries() {
			Assert.Equal("ISO", tree.Nodes[0].Text);
			// Opened for reading only, so that a read-only image opens too.
			Assert.False(iso.GetStream().CanWrite);
			// Only directories become tree nodes, so no file appears in the tree.
			Assert.Equal(new[] {"empty", "sub"}, tree.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(n => n));
			Assert.Equal("deeper", Node("sub").Nodes.Cast<TreeNode>().Single().Text);
			// Each line reads name|size|attributes, and sorting makes the check ignore the table's
			// order.
			Assert.Equal(new[] {"a.bin|3000|archive", "b.txt|3|archive", "empty|0|directory", "sub|2048|directory"}, Listing("").OrderBy(l => l));
			Assert.Equal(new[] {"deeper|2048|directory", "inner.txt|10|archive"}, Listing("sub").OrderBy(l => l));
			// A directory of size 0 is given no child table, so it lists nothing.
			Assert.Empty(Listing("empty"));
		}

		[Fact]
		public void FileIsExtractedByteForByte() {
			DirEntry aEntry = (DirEntry)Items("").Single(i => i.Text == "a.bin").Tag;
			aEntry.ExtractTo(iso, Path.Combine(dir, "a.out"));
			Assert.Equal(aBin, File.ReadAllBytes(Path.Combine(dir, "a.out")));

			// What File > Open ISO and a click on the file hand the viewer.
			FileViewer viewer = new FileViewer();
			viewer.iso = iso;
			viewer.TheFile = aEntry;
			Assert.Equal(39L * 2048, viewer.offset);
			Assert.Equal(3000L, viewer.size);

			// Scrolled past 2 GB into a 3 GB file, the 18 rows are read from there.
			viewer.size = 3L << 30;
			viewer.Init();
			((ScrollBar)typeof(HexEditor).GetField("yScroll", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(viewer)).Value = 150000000;
			using (Bitmap bitmap = new Bitmap(360, 222))
			using (Graphics graphics = Graphics.FromImage(bitmap))
				typeof(HexEditor).GetMethod("picView_Paint", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(viewer, new object[] {null, new PaintEventArgs(graphics, new Rectangle(0, 0, 360, 222))});
			Assert.Equal(39L * 2048 + (150000000L + 17) * 16, iso.GetPosition());
		}

		[Fact]
		public void DirectoryIsExtractedWithItsWholeTree() {
			((DirEntry)Node("sub").Tag).ExtractWithChildren(iso, new DirectoryInfo(dir));
			Assert.Equal(inner, File.ReadAllBytes(Path.Combine(dir, "sub/inner.txt")));
			Assert.Equal(xBin, File.ReadAllBytes(Path.Combine(dir, "sub/deeper/x.bin")));
			// Only inner.txt and deeper are written into sub.
			Assert.Equal(2, Directory.GetFileSystemEntries(Path.Combine(dir, "sub")).Length);
		}

		[Fact]
		public void FileThatIsNoXboxImageIsRefused() {
			string text = Path.Combine(dir, "text.iso");
			File.WriteAllText(text, "not an image");
			ISOFile notIso = new ISOFile();
			notIso.Open(text);
			// Any exception type passes; only its message is checked.
			Exception refused = Assert.ThrowsAny<Exception>(() => new ISOReader(notIso).readDirectoryStructure());
			Assert.Equal("Invalid ISO file (not XBOX or corrupt)", refused.Message);
			notIso.Close();
		}
	}
}
