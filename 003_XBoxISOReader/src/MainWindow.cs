/*
 * The main window of a viewer for disc image files. Opening an image creates an ISOFile, builds an
 * ISOReader over it, reads the directory structure and fills the tree. Selecting a tree node lists
 * that directory's entries and passes the entry to the viewer pane. Context menus extract one or
 * more files, or a whole directory, from the open image. The iso and reader fields hold the open
 * image; they are set on open and cleared on close, and every extraction passes iso along.
 */
namespace XBoxISOReader
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.IO;
	/// <summary>
	///    Huvudfönstret i programmet.
	/// </summary>
	public class MainWindow : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Built over the currently open image and set back to null when the image is closed.
		/// </summary>
		private ISOReader reader;
		private System.Windows.Forms.StatusBar statusBar;
		private System.Windows.Forms.MenuItem menuFileExit;
		private System.Windows.Forms.OpenFileDialog openFileDialog;
		private System.Windows.Forms.MenuItem menuSaveISO;
		private System.Windows.Forms.MenuItem menuOpenISO;
		private System.Windows.Forms.MenuItem menuHelpAbout;
		private System.Windows.Forms.MenuItem menuHelp;
		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.MenuItem menuFile;
		private System.Windows.Forms.MenuItem menuFileClose;
		private System.Windows.Forms.ImageList imageListISO;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.TreeView treeDirectories;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Label labelFilesIn;
		private System.Windows.Forms.StatusBarPanel textPanel;
		private System.Windows.Forms.ContextMenu contextFile;
		private System.Windows.Forms.MenuItem menuReplaceFile;
		private System.Windows.Forms.MenuItem menuItem3;
		private System.Windows.Forms.SaveFileDialog saveExtractDialog;
		private System.Windows.Forms.MenuItem menuExtractFile;
		private System.Windows.Forms.Label labelTreeCaption;
		private System.Windows.Forms.StatusBarPanel infoPanel;
		private System.Windows.Forms.ListView listFiles;
		private System.Windows.Forms.ColumnHeader headerFilename;
		private System.Windows.Forms.ColumnHeader headerFileSize;
		private System.Windows.Forms.ColumnHeader headerFileAttributes;
		private System.Windows.Forms.Splitter splitter2;
		private XBoxISOReader.FileViewer fileViewer;
		private System.Windows.Forms.StatusBarPanel statusBarPanel1;
		private System.Windows.Forms.StatusBarPanel statusBarPanel2;
		/// <summary>
		/// The open image, or null when none is open; the close handler checks for null before
		/// calling Close.
		/// </summary>
		private ISOFile iso;
		private System.Windows.Forms.ContextMenu contextDirectory;
		private System.Windows.Forms.MenuItem menuExtractDirectory;
		public MainWindow()
		{
		  InitializeComponent();
		}

  protected override void Dispose( bool disposing )
  {
   if( disposing )
   {
    if(components != null)
    {
     components.Dispose();
    }
   }
   base.Dispose( disposing );
  }
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(MainWindow));
			this.statusBar = new System.Windows.Forms.StatusBar();
			this.statusBarPanel1 = new System.Windows.Forms.StatusBarPanel();
			this.statusBarPanel2 = new System.Windows.Forms.StatusBarPanel();
			this.textPanel = new System.Windows.Forms.StatusBarPanel();
			this.menuFileExit = new System.Windows.Forms.MenuItem();
			this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
			this.menuSaveISO = new System.Windows.Forms.MenuItem();
			this.menuOpenISO = new System.Windows.Forms.MenuItem();
			this.menuHelpAbout = new System.Windows.Forms.MenuItem();
			this.menuHelp = new System.Windows.Forms.MenuItem();
			this.mainMenu = new System.Windows.Forms.MainMenu();
			this.menuFile = new System.Windows.Forms.MenuItem();
			this.menuFileClose = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.imageListISO = new System.Windows.Forms.ImageList(this.components);
			this.panel1 = new System.Windows.Forms.Panel();
			this.labelTreeCaption = new System.Windows.Forms.Label();
			this.treeDirectories = new System.Windows.Forms.TreeView();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.contextFile = new System.Windows.Forms.ContextMenu();
			this.menuExtractFile = new System.Windows.Forms.MenuItem();
			this.menuReplaceFile = new System.Windows.Forms.MenuItem();
			this.labelFilesIn = new System.Windows.Forms.Label();
			this.saveExtractDialog = new System.Windows.Forms.SaveFileDialog();
			this.infoPanel = new System.Windows.Forms.StatusBarPanel();
			this.listFiles = new System.Windows.Forms.ListView();
			this.headerFilename = new System.Windows.Forms.ColumnHeader();
			this.headerFileSize = new System.Windows.Forms.ColumnHeader();
			this.headerFileAttributes = new System.Windows.Forms.ColumnHeader();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.fileViewer = new XBoxISOReader.FileViewer();
			this.contextDirectory = new System.Windows.Forms.ContextMenu();
			this.menuExtractDirectory = new System.Windows.Forms.MenuItem();
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanel1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanel2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.textPanel)).BeginInit();
			this.panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.infoPanel)).BeginInit();
			this.SuspendLayout();
			// 
			// statusBar
			// 
			this.statusBar.Location = new System.Drawing.Point(0, 401);
			this.statusBar.Name = "statusBar";
			this.statusBar.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																						 this.statusBarPanel1,
																						 this.statusBarPanel2});
			this.statusBar.ShowPanels = true;
			this.statusBar.Size = new System.Drawing.Size(592, 20);
			this.statusBar.TabIndex = 0;
			// 
			// statusBarPanel1
			// 
			this.statusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.statusBarPanel1.Text = "Ready.";
			this.statusBarPanel1.Width = 476;
			// 
			// statusBarPanel2
			// 
			this.statusBarPanel2.Text = "-";
			// 
			// textPanel
			// 
			this.textPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.textPanel.MinWidth = 100;
			this.textPanel.Text = "Ready.";
			this.textPanel.Width = 576;
			// 
			// menuFileExit
			// 
			this.menuFileExit.Index = 4;
			this.menuFileExit.Text = "&Exit";
			this.menuFileExit.Click += new System.EventHandler(this.menuFileExit_Click);
			// 
			// openFileDialog
			// 
			this.openFileDialog.Filter = "XBOX ISOs (*.iso)|*.iso|All Files (*.*)|*.*";
			// 
			// menuSaveISO
			// 
			this.menuSaveISO.Enabled = false;
			this.menuSaveISO.Index = 2;
			this.menuSaveISO.Text = "&Save ISO...";
			// 
			// menuOpenISO
			// 
			this.menuOpenISO.Index = 0;
			this.menuOpenISO.Text = "&Open ISO...";
			this.menuOpenISO.Click += new System.EventHandler(this.menuOpenISO_Click);
			// 
			// menuHelpAbout
			// 
			this.menuHelpAbout.Index = 0;
			this.menuHelpAbout.Text = "&About...";
			this.menuHelpAbout.Click += new System.EventHandler(this.menuHelpAbout_Click);
			// 
			// menuHelp
			// 
			this.menuHelp.Index = 1;
			this.menuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuHelpAbout});
			this.menuHelp.Text = "&Help";
			// 
			// mainMenu
			// 
			this.mainMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuFile,
																					 this.menuHelp});
			// 
			// menuFile
			// 
			this.menuFile.Index = 0;
			this.menuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuOpenISO,
																					 this.menuFileClose,
																					 this.menuSaveISO,
																					 this.menuItem3,
																					 this.menuFileExit});
			this.menuFile.Text = "&File";
			// 
			// menuFileClose
			// 
			this.menuFileClose.Index = 1;
			this.menuFileClose.Text = "&Close ISO";
			this.menuFileClose.Click += new System.EventHandler(this.menuFileClose_Click);
			// 
			// menuItem3
			// 
			this.menuItem3.Index = 3;
			this.menuItem3.Text = "-";
			// 
			// imageListISO
			// 
			this.imageListISO.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.imageListISO.ImageSize = new System.Drawing.Size(16, 16);
			this.imageListISO.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListISO.ImageStream")));
			this.imageListISO.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.labelTreeCaption,
																				 this.treeDirectories});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(174, 401);
			this.panel1.TabIndex = 10;
			// 
			// labelTreeCaption
			// 
			this.labelTreeCaption.BackColor = System.Drawing.SystemColors.ControlDark;
			this.labelTreeCaption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.labelTreeCaption.Dock = System.Windows.Forms.DockStyle.Top;
			this.labelTreeCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.labelTreeCaption.ForeColor = System.Drawing.SystemColors.ControlLightLight;
			this.labelTreeCaption.Name = "labelTreeCaption";
			this.labelTreeCaption.Size = new System.Drawing.Size(174, 24);
			this.labelTreeCaption.TabIndex = 1;
			this.labelTreeCaption.Text = "Disc Directory Tree";
			this.labelTreeCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// treeDirectories
			// 
			this.treeDirectories.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.treeDirectories.ContextMenu = this.contextDirectory;
			this.treeDirectories.ImageList = this.imageListISO;
			this.treeDirectories.Location = new System.Drawing.Point(0, 24);
			this.treeDirectories.Name = "treeDirectories";
			this.treeDirectories.PathSeparator = "/";
			this.treeDirectories.Size = new System.Drawing.Size(174, 377);
			this.treeDirectories.Sorted = true;
			this.treeDirectories.TabIndex = 0;
			this.treeDirectories.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeDirectories_AfterSelect);
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(174, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(6, 401);
			this.splitter1.TabIndex = 15;
			this.splitter1.TabStop = false;
			// 
			// contextFile
			// 
			this.contextFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						this.menuExtractFile,
																						this.menuReplaceFile});
			this.contextFile.Popup += new System.EventHandler(this.contextFile_Popup);
			// 
			// menuExtractFile
			// 
			this.menuExtractFile.Index = 0;
			this.menuExtractFile.Text = "&Extract to file...";
			this.menuExtractFile.Click += new System.EventHandler(this.menuExtractFile_Click);
			// 
			// menuReplaceFile
			// 
			this.menuReplaceFile.Enabled = false;
			this.menuReplaceFile.Index = 1;
			this.menuReplaceFile.Text = "&Replace with file...";
			// 
			// labelFilesIn
			// 
			this.labelFilesIn.BackColor = System.Drawing.SystemColors.ControlDark;
			this.labelFilesIn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.labelFilesIn.Dock = System.Windows.Forms.DockStyle.Top;
			this.labelFilesIn.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.labelFilesIn.ForeColor = System.Drawing.SystemColors.ControlLightLight;
			this.labelFilesIn.Location = new System.Drawing.Point(180, 0);
			this.labelFilesIn.Name = "labelFilesIn";
			this.labelFilesIn.Size = new System.Drawing.Size(412, 24);
			this.labelFilesIn.TabIndex = 17;
			this.labelFilesIn.Text = "Files in (dir)";
			this.labelFilesIn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// saveExtractDialog
			// 
			this.saveExtractDialog.Filter = "All Files (*.*)|*.*";
			// 
			// infoPanel
			// 
			this.infoPanel.Text = "(no info)";
			// 
			// listFiles
			// 
			this.listFiles.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						this.headerFilename,
																						this.headerFileSize,
																						this.headerFileAttributes});
			this.listFiles.ContextMenu = this.contextFile;
			this.listFiles.Dock = System.Windows.Forms.DockStyle.Top;
			this.listFiles.Location = new System.Drawing.Point(180, 24);
			this.listFiles.Name = "listFiles";
			this.listFiles.Size = new System.Drawing.Size(412, 97);
			this.listFiles.SmallImageList = this.imageListISO;
			this.listFiles.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.listFiles.TabIndex = 20;
			this.listFiles.View = System.Windows.Forms.View.Details;
			this.listFiles.SelectedIndexChanged += new System.EventHandler(this.listFiles_SelectedIndexChanged);
			// 
			// headerFilename
			// 
			this.headerFilename.Text = "Name";
			this.headerFilename.Width = 200;
			// 
			// headerFileSize
			// 
			this.headerFileSize.Text = "Size";
			this.headerFileSize.Width = 80;
			// 
			// headerFileAttributes
			// 
			this.headerFileAttributes.Text = "Attributes";
			this.headerFileAttributes.Width = 100;
			// 
			// splitter2
			// 
			this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter2.Location = new System.Drawing.Point(180, 121);
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(412, 6);
			this.splitter2.TabIndex = 21;
			this.splitter2.TabStop = false;
			// 
			// fileViewer
			// 
			this.fileViewer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fileViewer.Location = new System.Drawing.Point(180, 127);
			this.fileViewer.Name = "fileViewer";
			this.fileViewer.Size = new System.Drawing.Size(412, 274);
			this.fileViewer.TabIndex = 22;
			this.fileViewer.TheFile = null;
			// 
			// contextDirectory
			// 
			this.contextDirectory.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							 this.menuExtractDirectory});
			this.contextDirectory.Popup += new System.EventHandler(this.contextDirectory_Popup);
			// 
			// menuExtractDirectory
			// 
			this.menuExtractDirectory.Index = 0;
			this.menuExtractDirectory.Text = "&Extract with subfiles to directory...";
			this.menuExtractDirectory.Click += new System.EventHandler(this.menuExtractDirectory_Click);
			// 
			// MainWindow
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.ClientSize = new System.Drawing.Size(592, 421);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.fileViewer,
																		  this.splitter2,
																		  this.listFiles,
																		  this.labelFilesIn,
																		  this.splitter1,
																		  this.panel1,
																		  this.statusBar});
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.mainMenu;
			this.MinimumSize = new System.Drawing.Size(400, 300);
			this.Name = "MainWindow";
			this.Text = "XBox ISO Reader by Jamie Sample";
			this.Load += new System.EventHandler(this.MainWindow_Load);
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanel1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarPanel2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.textPanel)).EndInit();
			this.panel1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.infoPanel)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Applikationens main entrypoint.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// Runs the message loop on this thread until the main window closes; the STAThread
			// attribute on Main gives the thread the apartment model that the common dialogs and
			// the Shell32 COM call need.
			Application.Run(new MainWindow());
		}

		/// <summary>
		/// Launcha om dialog..
		/// </summary>
		private void menuHelpAbout_Click(object sender, System.EventArgs e)
		{
			AboutWindow about = new AboutWindow();
			about.ShowDialog(this);
		}

		/// <summary>
		/// Genväg för att stänga programmet.
		/// </summary>
		private void menuFileExit_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void MainWindow_Load(object sender, System.EventArgs e)
		{
			fileViewer.TheFile = null;
		}

		private void treeDirectories_Click(object sender, System.EventArgs e)
		{
		}

		private void menuOpenISO_Click(object sender, System.EventArgs e)
		{
			if (openFileDialog.ShowDialog(this)==DialogResult.OK)
			{
				// The image shown so far is closed and cleared first, so that a failed open leaves
				// none of it behind.
				menuFileClose_Click(sender, e);
				try
				{
					// The reader is built only after Open has run, and the tree is filled only
					// after the structure has been read; any exception on the way is shown in a
					// message box with its full text.
					iso = new ISOFile();
					iso.Open(openFileDialog.FileName);
					// Create an ISO reader;
					reader = new ISOReader(iso);
					reader.readDirectoryStructure();
					reader.fillTree(treeDirectories);
					fileViewer.iso = iso;
				}
				catch (Exception x)
				{
					MessageBox.Show(this,"ERROR: "+x.ToString(),x.Message);
				}
			}
		}

		private void menuFileClose_Click(object sender, System.EventArgs e)
		{
			// The null check lets this handler run with no image open, which happens when it is
			// called before the first open.
			if (iso!=null)
			{
				iso.Close();
			}
			reader = null;
			fileViewer.TheFile = null;
			fileViewer.iso = null;
			iso = null;
			treeDirectories.Nodes.Clear();
			listFiles.Items.Clear();
		}

		private void panelPreview_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
		}

		private void treeDirectories_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// A node's Tag holds its DirEntry; if the Tag is null, only the caption is updated.
			DirEntry entry = (DirEntry)e.Node.Tag;
			// FullPath joins node texts with the "/" PathSeparator, so child "B" under root "A"
			// shows as "A/B".
			labelFilesIn.Text = "Contents of ["+e.Node.FullPath+"]:";
			if (entry!=null)
			{
				// Tests the directory bit (16). A file entry clears the list instead.
				if ((entry.attributes & EntryAttributes.directory) != 0)
				{
					listFiles.Enabled = true;
					listFiles.Items.Clear();
					entry.listChildren(listFiles);
				} else {
					listFiles.Items.Clear();
				}
				// An empty directory or a plain file gets a placeholder row. Its Tag is null, and
				// the list is disabled so the row can't be used.
				if (listFiles.Items.Count == 0)
				{
					listFiles.Items.Add(new ListViewItem("(no files)"));
					listFiles.Enabled = false;
				}

				fileViewer.TheFile = entry;
			}
		}

		private void listFiles_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				// Indexing SelectedItems[0] throws when nothing is selected, for example while the
				// selection is being cleared. The catch ignores that case, so the viewer keeps its
				// last entry.
				DirEntry entry = (DirEntry)listFiles.SelectedItems[0].Tag;
				fileViewer.TheFile = entry;
			}
			catch (Exception x)
			{
				x.GetType();
			}
		}

		/// <summary>
		/// Shows the Shell32 folder dialog owned by the given control. Returns the chosen folder's
		/// path, or null on cancel or on any error.
		/// </summary>
		public static string browseForFolder(System.Windows.Forms.Control pControl, String pMessage)
		{
			String folder = null;
			try
			{
				Shell32.Shell shell = new Shell32.ShellClass();
				Shell32.Folder selfolder = shell.BrowseForFolder(pControl.Handle.ToInt32(), pMessage, 8, "");
				// The selected folder's own item gives its path, empty folder or not. A cancelled
				// dialog throws here, so null means "nothing chosen".
				Shell32.FolderItem result = ((Shell32.Folder2)selfolder).Self;
				folder = result.Path;
			}
			catch {} // we don't care
			return folder;
		}

		private void listFiles_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
		}

		private void menuExtractFile_Click(object sender, System.EventArgs e)
		{
		 if (listFiles.SelectedItems.Count >= 1)
		 {
		  // Each selected entry gets its own save dialog, prefilled with its name. Cancelling any
		  // dialog ends the loop, and files already extracted stay where they were written.
		  foreach (ListViewItem l in listFiles.SelectedItems)
		  {
		   DirEntry entry = ((DirEntry)l.Tag);
		   if (entry!=null)
		   {
		    saveExtractDialog.FileName = entry.fileName;
		    if (DialogResult.Cancel == saveExtractDialog.ShowDialog(this))
		    {
		     return;
		    }
		    statusBar.Panels[0].Text = "Extracting file...";
		    entry.ExtractTo(iso,saveExtractDialog.FileName);
		    statusBar.Panels[0].Text = "Ready.";
		   }
		  }
		 }
		}

		private void contextFile_Popup(object sender, System.EventArgs e)
		{
			// Extraction reads listFiles.SelectedItems, so the menu item is enabled only while at
			// least one item is selected.
			menuExtractFile.Enabled = listFiles.SelectedItems.Count > 0;
		}

		private void listFiles_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
		}

		private void contextDirectory_Popup(object sender, System.EventArgs e)
		{
			// Extraction reads the tree's SelectedNode, so the menu item is enabled only while a
			// node is selected.
			if (treeDirectories.SelectedNode!=null)
			{
				menuExtractDirectory.Enabled = true;
			} else {
				menuExtractDirectory.Enabled = false;
			}
		
		}

		private void menuExtractDirectory_Click(object sender, System.EventArgs e)
		{
			DirEntry entry = ((DirEntry)treeDirectories.SelectedNode.Tag);
			if (entry!=null)
			{
				// A null result means the folder dialog was cancelled or failed, so nothing is
				// extracted.
				String dir = browseForFolder(this,"Select folder to extract to:");
				if (dir==null)
				{
					return;
				}
				statusBar.Panels[0].Text = "Extracting directory...";
				entry.ExtractWithChildren(iso, new DirectoryInfo(dir));
				statusBar.Panels[0].Text = "Ready.";
			}
		}

	}

	/// <summary>
	/// Attribute bits of a directory entry. Each value is a distinct power of two, so values
	/// combine and are tested with &amp;; a read-only directory, for example, is 1 | 16 = 17.
	/// </summary>
	public enum EntryAttributes : int
	{
		readOnly = 1,
		hidden = 2,
		system = 4,
		directory = 16,
		archive = 32,
		normal = 128,
	}
}
