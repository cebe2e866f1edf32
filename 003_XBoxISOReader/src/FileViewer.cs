namespace XBoxISOReader {
	/// <summary>
	/// Shows an entry of the open image in hex: the HexEditor set to the entry's bytes. While no
	/// image is open it shows "Not Available".
	/// </summary>
	public class FileViewer : HexEditor {
		DirEntry theFile;

		public DirEntry TheFile {
			get { return theFile; }
			set {
				theFile = value;
				if (value == null) {
					offset = 0;
					size = 0;
					// Repainted later: the image may be closing as the entry is cleared.
					Invalidate(true);
					return;
				}
				offset = (long)value.sector * iso.GetSectorSize();
				size = value.size;
				Init();
			}
		}
	}
}
