using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
namespace XBoxISOReader {
	/// <summary>
	/// One entry of an XDVDFS directory table. A directory's entries form a binary tree: left and
	/// right hold the rest of the same directory, child the first entry of a subdirectory's table.
	/// </summary>
	public class DirEntry {
		public EntryAttributes attributes;
		public DirEntry child;
		public string fileName;
		/// <summary>Index into imageListISO: 0 the disc, 1 a directory, 2 a file.</summary>
		public int icon;
		internal uint sector;
		internal uint size;
		DirEntry left;
		DirEntry right;

		/// <summary>
		/// Reads the entry at the stream's position, the rest of its directory, and for a
		/// directory its own table. offset is the start of the table that the entry stands in.
		/// </summary>
		public void read(ISOFile iso, long offset) {
			ushort leftOffset = iso.reader.ReadUInt16();
			ushort rightOffset = iso.reader.ReadUInt16();
			sector = iso.reader.ReadUInt32();
			size = iso.reader.ReadUInt32();
			attributes = (EntryAttributes)iso.reader.ReadByte();
			int nameLength = iso.reader.ReadByte();
			fileName = Encoding.ASCII.GetString(iso.reader.ReadBytes(nameLength));
			icon = isDirectory() ? 1 : 2;

			left = readSubtree(iso, offset, leftOffset);
			right = readSubtree(iso, offset, rightOffset);
			if (isDirectory() && size != 0) {
				child = new DirEntry();
				iso.SeekToSector(sector);
				child.read(iso, iso.GetPosition());
			}
		}

		/// <summary>
		/// The entry at subtreeOffset, counted in 4-byte units from the table's start, with all
		/// below it; null for 0, which is none.
		/// </summary>
		static DirEntry readSubtree(ISOFile iso, long offset, ushort subtreeOffset) {
			if (subtreeOffset == 0)
				return null;
			DirEntry entry = new DirEntry();
			iso.SetPosition(offset + subtreeOffset * 4L);
			entry.read(iso, offset);
			return entry;
		}

		bool isDirectory() {
			return (attributes & EntryAttributes.directory) != 0;
		}

		/// <summary>Calls visit for this entry and the rest of its directory, in the table's order.</summary>
		void eachInDirectory(Action<DirEntry> visit) {
			if (left != null)
				left.eachInDirectory(visit);
			visit(this);
			if (right != null)
				right.eachInDirectory(visit);
		}

		/// <summary>Adds a node for this entry under parent, with nodes for its subdirectories below it.</summary>
		public void addToNode(TreeNode parent) {
			TreeNode node = new TreeNode(fileName, icon, icon);
			node.Tag = this;
			parent.Nodes.Add(node);
			if (child != null)
				child.eachInDirectory(delegate(DirEntry e) {
					if (e.isDirectory())
						e.addToNode(node);
				});
		}

		/// <summary>Lists this directory's entries: name, size and attributes.</summary>
		public void listChildren(ListView list) {
			if (child == null)
				return;
			child.eachInDirectory(delegate(DirEntry e) {
				string attributeNames = "";
				foreach (EntryAttributes a in Enum.GetValues(typeof(EntryAttributes)))
					if ((e.attributes & a) != 0)
						attributeNames += (attributeNames == "" ? "" : ", ") + a;
				ListViewItem item = new ListViewItem(new string[] {e.fileName, e.size.ToString(), attributeNames}, e.icon);
				item.Tag = e;
				list.Items.Add(item);
			});
		}

		/// <summary>Writes the file's bytes to path.</summary>
		public void ExtractTo(ISOFile iso, string path) {
			using (FileStream output = new FileStream(path, FileMode.Create)) {
				iso.SeekToSector(sector);
				long remaining = size;
				while (remaining > 0) {
					byte[] buffer = iso.reader.ReadBytes((int)Math.Min(remaining, 1 << 16));
					// An image cut short ends the file where the image ends.
					if (buffer.Length == 0)
						break;
					output.Write(buffer, 0, buffer.Length);
					remaining -= buffer.Length;
				}
			}
		}

		/// <summary>Writes the entry into dir: a file, or a directory with all that lies below it.</summary>
		public void ExtractWithChildren(ISOFile iso, DirectoryInfo dir) {
			if (!isDirectory()) {
				ExtractTo(iso, Path.Combine(dir.FullName, fileName));
				return;
			}
			DirectoryInfo sub = dir.CreateSubdirectory(fileName);
			if (child != null)
				child.eachInDirectory(delegate(DirEntry e) {
					e.ExtractWithChildren(iso, sub);
				});
		}
	}
}
