/*
 * Draws a hex dump of an opened image file in a WinForms control, and checks that file's Xbox
 * media header to build a directory tree. HexEditor reads through the shared ISOFile: each paint
 * seeks to offset plus the row's byte position, reads 16 bytes and formats the address, the hex
 * bytes and the text. ISOFile wraps a read-only FileStream and BinaryReader; SeekToSector,
 * GetPosition and SetPosition do nothing until Open succeeds. ISOReader checks the header in
 * sector 32 and passes the root's child to DirEntry.read, so readDirectoryStructure must run
 * before fillTree.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using System.Text;
namespace XBoxISOReader {
	public class HexEditor : System.Windows.Forms.UserControl {

		/// <summary>
		/// Each paint moves this file's stream position, which any other reader of the same ISOFile
		/// also uses.
		/// </summary>
		public ISOFile iso;
		/// <summary>
		/// Added to every row's read position but not to the printed address.
		/// </summary>
		public long offset = 0;
		private System.Windows.Forms.VScrollBar yScroll;
		/// <summary>
		/// Sets the scrollbar range in Init, and bytes at or past it are drawn gray.
		/// </summary>
		public long size = 0;
		private System.Windows.Forms.PictureBox picView;

		private System.ComponentModel.Container components = null;
		
		private int rowWidth = 16;

		private int numRows = 1;
		private int rowHeight = 12;

		public HexEditor() {
			InitializeComponent();

		}

		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if( components != null )
					components.Dispose();
			}
			 base.Dispose( disposing );
		}
		private void InitializeComponent() {
			this.yScroll = new System.Windows.Forms.VScrollBar();
			this.picView = new System.Windows.Forms.PictureBox();
			this.SuspendLayout();
			// 
			// yScroll
			// 
			this.yScroll.Dock = System.Windows.Forms.DockStyle.Right;
			this.yScroll.Location = new System.Drawing.Point(342, 0);
			this.yScroll.Name = "yScroll";
			this.yScroll.Size = new System.Drawing.Size(18, 222);
			this.yScroll.TabIndex = 0;
			this.yScroll.Scroll += new System.Windows.Forms.ScrollEventHandler(this.yScroll_Scroll);
			// 
			// picView
			// 
			this.picView.Dock = System.Windows.Forms.DockStyle.Fill;
			this.picView.Name = "picView";
			this.picView.Size = new System.Drawing.Size(342, 222);
			this.picView.TabIndex = 1;
			this.picView.TabStop = false;
			this.picView.Paint += new System.Windows.Forms.PaintEventHandler(this.picView_Paint);
			// 
			// HexEditor
			// 
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.picView,
																		  this.yScroll});
			this.Font = new System.Drawing.Font("Courier New", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "HexEditor";
			this.Size = new System.Drawing.Size(360, 222);
			this.Resize += new System.EventHandler(this.HexEditor_Resize);
			this.Load += new System.EventHandler(this.HexEditor_Load);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.HexEditor_Paint);
			this.ResumeLayout(false);
		}

		public void Init() {			
			int topByte = ((this.yScroll.Value) * rowWidth);

			rowWidth = 16;
			// Integer division, so a height of 222 gives 18 whole rows.
			numRows = this.Size.Height / rowHeight;
            
			// Rounds up to whole rows, e.g. a size of 33 gives (33 + 15) / 16 = 3.
			this.yScroll.Maximum = (int) ((size + (rowWidth - 1)) / rowWidth);
            
			if (this.yScroll.Maximum < 0)
				this.yScroll.Maximum = 0;
            
			this.yScroll.LargeChange = numRows;            
			this.yScroll.Minimum = 0;

			int topRow = (topByte / rowWidth);
            
			if (topRow < 0)
				topRow = 0;
            
			if (topRow > this.yScroll.Maximum)
				topRow = this.yScroll.Maximum;            

			this.Refresh();
		}

		private void HexEditor_Paint(object sender, System.Windows.Forms.PaintEventArgs e) {
		}

		private void HexEditor_Load(object sender, System.EventArgs e) {

		}

		private void HexEditor_Resize(object sender, System.EventArgs e) {
			Init();
		}

		private void yScroll_Scroll(object sender, System.Windows.Forms.ScrollEventArgs e) {
			this.picView.Refresh();
		}

		private char fixupChar(char c) {
			if (c < ' ')
				c = ' ';
			return c;
		}

		private void picView_Paint(object sender, System.Windows.Forms.PaintEventArgs e) {
			if (iso == null) {
				e.Graphics.DrawString("Not Available", Font, Brushes.Red, 3, 3);
				return;
			}
			System.Text.ASCIIEncoding ae = new ASCIIEncoding();

			for (int row = 0; row < this.numRows; row++) {

				// With scroll value 2 and row 1 this reads from offset + 48.
				iso.SetPosition(offset + (((long)(yScroll.Value) + row) * rowWidth));

				byte [] rowBytes = iso.reader.ReadBytes(rowWidth);
				// A short read near the end of the file is padded with zero bytes so the loops
				// below can index all 16.
				if (rowBytes.Length < rowWidth) {
					byte [] full = new byte[rowWidth];
					Array.Copy(rowBytes, full, rowBytes.Length);
					rowBytes = full;
				}


				string s = "";
				s += ((row + (long)yScroll.Value) * rowWidth).ToString("X8");
				s += " ";

				int grayFrom = -1;

				long currentPos = (((long)(yScroll.Value) + row) * rowWidth);
				// grayFrom = 8 splits right after the eight-digit address, so a row that starts at or
				// past size shows its whole byte and text part in gray.
				if (currentPos >= size && grayFrom == -1) {
					grayFrom = 8;
				}

				string rowText = "";

				// With size 20 and a row starting at 16, the split is set at j = 3, so bytes 16 to
				// 19 stay black and the rest are gray.
				for (int j = 0; j < rowWidth; j++) {
					s += " " + rowBytes[j].ToString("x2");
					if (j == 7) {
						s += " ";
					}
					// Records the length of s once the last byte before size has been appended, unless
					// it ends the row; from that point on the row is drawn gray.
					if (currentPos + 1 >= size && j + 1 < rowWidth && grayFrom == -1) {
						grayFrom = s.Length;
					}

					currentPos++;
				}
				s += "  ";
				// ASCIIEncoding turns bytes above 127 into '?', and fixupChar turns control bytes
				// into spaces.
				rowText = new string(ae.GetChars(rowBytes));

				for (int y = 0; y < rowText.Length; y++) {
					s += this.fixupChar(rowText[y]);
				}
				if (grayFrom != -1) {
					e.Graphics.DrawString(s.Substring(0, grayFrom), Font, Brushes.Black, 3, row * rowHeight);
					// The gray part starts at the measured width of the black part.
					e.Graphics.DrawString(s.Substring(grayFrom), Font, Brushes.Gray, e.Graphics.MeasureString(s.Substring(0, grayFrom), Font).Width, row * rowHeight);
				} else {
					e.Graphics.DrawString(s, Font, Brushes.Black, 3, row * rowHeight);
				}
			}
		}
	}

	public class ISOFile {
		/// <summary>
		/// SeekToSector multiplies as long, so high sector numbers do not overflow int.
		/// </summary>
		const int sectorSize = 2048;
		bool isOpen;
		FileStream stream;

		public BinaryReader reader;
		public ISOFile() {
			isOpen = false;
		}
        public void Open(string filename)
        {
            try {
                stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                reader = new BinaryReader(stream);
                isOpen = true;
            } catch (Exception e) {								
				// The exception is shown rather than rethrown, so a failed Open only leaves isOpen
				// false.
				MessageBox.Show(e.ToString());
				isOpen = false;
            }
		}
		public void Close() {
			if (stream != null)
				stream.Close();
			stream = null;
			isOpen = false;
		}
		public void SeekToSector(uint num) {
			if (isOpen)
				stream.Seek((long)num * sectorSize, SeekOrigin.Begin);
		}
		public long GetPosition() {
			if (isOpen)
				return stream.Position;
			else
				return 0;
		}
		public void SetPosition(long pos) {
			if (isOpen)
				stream.Position = pos;
		}

		public void Seek(long delta) {
			stream.Seek(delta, System.IO.SeekOrigin.Current);
		}
		public long GetSize() {
			return stream.Length;
		}
		public int GetSectorSize() {
			return sectorSize;
		}
		public System.IO.Stream GetStream() {
			return stream;
		}

	}
	public class ISOReader {
		DirEntry rootEntry;

		ISOFile iso;
		ulong creationTime;
		uint rootDataSector;
		uint rootDataSize;
		bool[] sectorsUsed;
		int numSectors;

		public ISOReader(ISOFile f) {
			iso = f;
			// Integer division drops a partial last sector, e.g. 5000 bytes gives 2 sectors.
			numSectors = (int) (f.GetSize() / f.GetSectorSize());
			
			sectorsUsed = new bool[numSectors];
		}

		public void readDirectoryStructure() {
			// Sector 32 starts at byte 65536; the 20-byte magic, two uints and a ulong take 36
			// bytes, and skipping 1992 more puts the second magic at the sector's last 20 bytes.
			iso.SeekToSector(32);
			string st = new string(iso.reader.ReadChars(20));
			if (st != "MICROSOFT*XBOX*MEDIA")
				throw new Exception("Invalid ISO file (not XBOX or corrupt)");

			rootDataSector = iso.reader.ReadUInt32();
			rootDataSize = iso.reader.ReadUInt32();
			creationTime = iso.reader.ReadUInt64();

			iso.Seek(1992);

			st = new string(iso.reader.ReadChars(20));
			if (st != "MICROSOFT*XBOX*MEDIA") {
				throw new Exception("Invalid ISO file (not XBOX or corrupt)");
            }

			// With a zero root size rootEntry stays null, and fillTree adds nothing.
			if (rootDataSize != 0) {
				rootEntry = new DirEntry();
				rootEntry.attributes = EntryAttributes.directory;
				// The root is a made-up directory named "ISO", and its child holds what is read
				// from the root sector.
				rootEntry.child = new DirEntry();

				iso.SeekToSector(rootDataSector);
				long offset = iso.GetPosition();

				rootEntry.child.read(iso, offset);

				rootEntry.fileName = "ISO";
			}
		}

		public void fillTree(System.Windows.Forms.TreeView tree) {
			if (this.rootEntry == null)
				return;

			TreeNode n = new TreeNode("base",0,0);
			this.rootEntry.addToNode(n);
			this.rootEntry.icon = 0;

			// Only the first node added under the temporary base node is moved into the tree.
			tree.Nodes.Add(n.Nodes[0]);
			tree.Nodes[0].ExpandAll();

		}
	}
}
