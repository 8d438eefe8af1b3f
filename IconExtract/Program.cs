using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using System.Collections.Generic;

namespace IconExtract
{
	public class Program
	{
		/// <summary>
		/// Three UInt16 fields: reserved, type and image count.
		/// </summary>
		public const int ICO_HEADER_SIZE=6;
		public const int ICO_HEADER_TYPE=1;
		public const int ICO_HEADER_RESERVE=0;
		
		/// <summary>
		/// Matches the reads per entry: 4 single bytes, 2 UInt16 and 2 UInt32.
		/// </summary>
		public const int ICO_ENTRY_SIZE=16;
		
		
		public const int BMP_HEADER_SIZE=14;
		public const int BMP_HEADER_TYPE=0x4D42; 
		public const int BMP_HEADER_RESERVE=0;
		
		public const int BMP_INFO_SIZE=40;
		public const int BMP_HEADER_ID=40;
		
		// The PNG signature bytes 0x89 "PNG" read as a little-endian UInt32.
		public const int PNG_HEADER_ID=0x474E5089;
		
		public static Form MainForm;
		public static TreeView Sources;
		public static PictureBox ImageView;
		public static Button OpenSource;
		public static Button SaveCurrent;
		public static Button SaveAll;
		
		/// <summary>
		/// Windows Forms dialogs and drag-and-drop need a single-threaded apartment.
		/// </summary>
		[STAThread]
		public static void Main()
		{
			Run();
		}
		
		// Read Color from Alpha[optional]+B+G+R bytes
		public static System.Drawing.Color ReadArgb(System.IO.BinaryReader reader, bool alpha = false)
		{
			// Always consumes 4 bytes, because palette entries carry a fourth byte even when alpha
			// is ignored.
			var b = reader.ReadByte(); // BB
			var g = reader.ReadByte(); // GG
			var r = reader.ReadByte(); // RR
			var a = reader.ReadByte(); // AA
			
			int alp;
			if (alpha) alp=a;
			else alp = 255;
			
			return Color.FromArgb(alp, r, g, b); // AARRGGBB
		}
		
		// Read Color from B+G+R bytes (24 bits) or from a word of 5-bit R+G+B (16 bits)
		public static System.Drawing.Color ReadRgb(System.IO.BinaryReader reader, int bits)
		{
			if (bits == 16)
			{
				// Each 5-bit value is scaled from 0-31 to 0-255.
				int v = reader.ReadUInt16();
				return Color.FromArgb((v >> 10 & 31) * 255 / 31, (v >> 5 & 31) * 255 / 31, (v & 31) * 255 / 31);
			}
			var b = reader.ReadByte(); // BB
			var g = reader.ReadByte(); // GG
			var r = reader.ReadByte(); // RR
			return Color.FromArgb(r, g, b);
		}

		// Convert to full transparent color
		public static System.Drawing.Color Mask(System.Drawing.Color color)
		{
			return Color.FromArgb(0, color.R, color.G, color.B);
		}
		
		// Read all entries from ICO and separate it
		public static IconEntry[] GetIconEntries(BinaryReader data)
		{
			// Check the file for length errors
			var length = data.BaseStream.Length;
			// Even an empty icon must be longer than one header plus one entry, 22 bytes.
			if (length <= ICO_HEADER_SIZE + ICO_ENTRY_SIZE)
			{
				throw new Exception(string.Format("Invalid file length={0}.",length));
			}
			
			// Check the header
			if (
				(data.ReadUInt16() != ICO_HEADER_RESERVE) ||
				(data.ReadUInt16() != ICO_HEADER_TYPE)
			) throw new Exception("Invalid Header.");
			
			// Get count of images
			ushort count = data.ReadUInt16();
			// Requires the file to extend past the whole entry table. A count of 0 yields an empty
			// array and a root node with no frames.
			if (length <= ((long)ICO_HEADER_SIZE + count * ICO_ENTRY_SIZE))
			{
				throw new Exception(string.Format("Invalid file length={0} for {1} Entries.",length,count));
			}
			
			// Header is ok, now process image entries
			// Init storage
			var entries = new IconEntry[count];
			
			// Fill entries with fields
			for (int i = 0; i < count; i++)
			{
				entries[i].Width = data.ReadByte(); // 1 byte, 0 if width=256
				entries[i].Height = data.ReadByte(); // 1 byte, 0 if height=256
				entries[i].Colors = data.ReadByte(); // 1 byte, 0 if bit count>=8
				entries[i].Reserved = data.ReadByte(); // reserved 1 byte, always 0
				entries[i].Planes = data.ReadUInt16(); // 2 bytes, color planes
				entries[i].BitCount = data.ReadUInt16(); // 2 bytes, bits per pixel
				entries[i].Size = data.ReadUInt32(); // 4 bytes, size in bytes of the image
				entries[i].Offset = data.ReadUInt32(); // 4 bytes, offset in file of the image
			}
			
			return entries;
		}
		
		// This method reads image bytes, then fills a Bitmap with this data and the palette
		// Supported bits: 1, 4, 8
		public static Bitmap ExtractBitmap(BinaryReader data, int width, int height, int bits, params Color[] palette)
		{
			Func<int,int> remap = null;
			
			// Bits remapping function
			switch (bits)
			{
				case 1:
					// Maps pixel index i to the shift that brings its bit to the bottom of the
					// little-endian word. Within a byte the leftmost pixel is bit 7, so i=0 gives
					// 7, i=7 gives 0 and i=8 gives 15. Masking with 0x18 and 0x07 makes the
					// pattern repeat every 32 pixels.
					remap = p => ((p & 0x18) + (7 - (p & 0x07)));
					break;
				case 4:
					// Two pixels per byte, with the left pixel in the high nibble. i=0 gives 4,
					// i=1 gives 0 and i=2 gives 12. The pattern repeats every 8 pixels.
					remap = p => (4 * ((p & 0x06) + (1 - (p & 0x01))));
					break;
				case 8:
					// One pixel per byte, so the shift is 8 times i mod 4. i=5 gives 8, the second
					// byte of the word.
					remap = p => ((p & 0x03) << 3);
					break;
			}
			
			// Keeps the low bits of one pixel: 1 for 1 bit, 15 for 4 bits, 255 for 8 bits. For any
			// other bit count remap stays null, so callers must pass only 1, 4 or 8.
			var mask = 255 >> (8 - bits);
			var b = new Bitmap(width, height);
			uint cur = 0;
			
			// Rows are stored bottom-up, so the first row read is the last image row.
			for (int j = height - 1; j >= 0; j--)
			{
				// n starts at 32 so each row begins with a fresh word. This reads rows padded to
				// whole 4-byte words, for example a 16-wide 4-bit row takes 8 bytes.
				for (int i = 0, n = 32; i < width; i++)
				{
					// 32 buffer was written, (re)read next 4 bytes
					if (n == 32)
					{
						cur = data.ReadUInt32();
						n = 0;
					}
					b.SetPixel(i, j, palette[(int)(cur >> remap(i)) & mask]);
					n += bits;
				}
			}
			
			return b;
		}
		
		// Extract single image from ICO
		public static Bitmap ExtractBmpFrame(BinaryReader data, int offset)
		{
			// bmpinfo 40 byte
			// byte 0-3 (4bytes) HEADER_ID=40, sizeof this struct
			// byte 4-7 (4bytes) width
			// byte 8-11 (4bytes) height x2
			// byte 12-13 (2bytes) planes
			// byte 14-15 (2bytes) bits per pixel 1,2,4,8,16,24,32
			// byte 16-19 (4bytes) compression
			// byte 20-23 (4bytes) image size
			// byte 24-27 (4bytes) X resolution
			// byte 28-32 (4bytes) Y resolution
			// byte 32-35 (4bytes) colors used
			// byte 36-39 (4bytes) colors important
			
			// Initial state
			data.BaseStream.Position = offset + 4;
			
			var width = data.ReadUInt32();
			// The stored height covers both the color image and the AND mask that follows it, so
			// it is halved. For example 64 becomes 32.
			var height = data.ReadUInt32() >> 1;
			
			data.BaseStream.Position += 2;
			
			var bits = data.ReadUInt16();
			
			// Skips compression, image size, both resolutions, colors used and colors important,
			// leaving the position at the palette or the pixels.
			data.BaseStream.Position += 6*4;
			
			// Check the frame dimensions against the data left in the file
			long remaining = data.BaseStream.Length - data.BaseStream.Position;
			// Each palette entry takes 4 bytes. For example 4 bits gives 16 entries and 64 bytes.
			long paletteBytes = bits <= 8 ? (4L << bits) : 0L;
			// Rows are padded to whole 4-byte words. For example width 16 at 32 bits gives 64
			// bytes per row, and width 2 at 24 bits gives 8.
			long rowBytes = 4L * (((long)width * bits + 31) / 32);
			// Compares by division so height times rowBytes cannot overflow. rowBytes is never
			// zero here because width is checked first. width must fit in int for the casts below.
			if (
				(bits <= 8 && bits != 1 && bits != 4 && bits != 8) ||
				width == 0 || width > int.MaxValue || height == 0 ||
				paletteBytes > remaining ||
				height > (remaining - paletteBytes) / rowBytes
			) throw new Exception(string.Format("Invalid bitmap frame width={0} height={1} bits={2}.",width,height,bits));
			
			Bitmap bm;
			
			// Bitmaps with bits<=8 have color palette, more info here: https://en.wikipedia.org/wiki/BMP_file_format#Basic_Bitmap_Data_Storage
			if (bits <= 8)
			{
				Color[] palette = new Color[1 << bits];
				for (int i = 0; i < palette.Length; i++) palette[i] = ReadArgb(data);
				
				bm = ExtractBitmap(data, (int)width, (int)height, bits, palette);
				
				// Also Bitmaps with bits<=8 have an additional mask data, more info here: https://en.wikipedia.org/wiki/BMP_file_format#ICO_file_format
				// If present, we have to read it and mask result bitmap
				if (bits > 1)
				{
					// The AND mask is 1 bit per pixel with rows padded to 4 bytes. For example
					// 32x32 takes 128 bytes. If the file is shorter than this, no mask is applied.
					var masklength = 4*((width+31)/32)*height;
					if (data.BaseStream.Length - data.BaseStream.Position >= masklength)
					{
						// A mask bit of 1 picks index 1, whose alpha is 0, and marks that pixel
						// transparent. 1-bit frames skip this step.
						var mask = ExtractBitmap(data,(int)width, (int)height, 1, new Color[] {Color.FromArgb(255,0,0,0), Color.FromArgb(0,0,0,0)});
						for (int i = 0; i < (int)width; i++) 
						{
							for (int j = 0; j < (int)height; j++)
							{
								if (mask.GetPixel(i,j).A == 0)
								{
									bm.SetPixel(i, j, Mask(bm.GetPixel(i,j)));
								}
							}
						}
					}
				}
			}
			else
			{
				// If bits>8:
				//  There are no extra color palette
				//  Each pixel describes 4 bytes BGRA (32 bits), 3 bytes BGR (24) or 5-bit RGB (16)
				bm = new Bitmap((int)width, (int)height);
				
				// Rows come bottom row first, each padded to rowBytes, and a 32-bit pixel keeps its
				// alpha. No AND mask is read for these frames.
				for (int j = (int)(height-1); j >= 0; j--)
				{
					var rowEnd = data.BaseStream.Position + rowBytes;
					for (int i = 0; i < (int)(width); i++)
						bm.SetPixel(i,j,bits == 32 ? ReadArgb(data, true) : ReadRgb(data, bits));
					data.BaseStream.Position = rowEnd;
				}
			}
			
			return bm;
		}
		
		// Read ICO file and parse it to list of Bitmaps
		public static List<Bitmap> IconExtractFrames(BinaryReader data)
		{
			var res = new List<Bitmap>();
			
			var entries = GetIconEntries(data);
			foreach (var entry in entries)
			{
				// Each frame must lie entirely inside the file before it is seeked to.
				if (entry.Offset + entry.Size > data.BaseStream.Length)
				{
					throw new Exception(string.Format("Incorrect Offset={0:X8} or Size={1} of IcoEntry.",entry.Offset,entry.Size));
				}
				
				// A Bitmap begins at the entry Offset
				data.BaseStream.Position = entry.Offset;
				
				// The first four bytes tell the two frame kinds apart. A bitmap starts with its
				// info-header size of 40. A PNG is matched against PNG_HEADER_ID.
				var header = data.ReadUInt32();
				if (header == BMP_HEADER_ID)
				{
					var b = ExtractBmpFrame(data, (int)entry.Offset);
					// The tag doubles as the ImageList key for the tree icon, so it must match a
					// key added in Run.
					b.Tag="bmp";
					res.Add(b);
				}
				else if (header == PNG_HEADER_ID)
				{
					var png = new byte[(int)entry.Size];
					// Rewinds because the four bytes just read belong to the PNG data itself.
					data.BaseStream.Position = entry.Offset;
					data.Read(png, 0, (int)entry.Size);
					
					// The MemoryStream is not disposed, since GDI+ may read from it for as long as
					// the Bitmap lives.
					var b = new Bitmap(new System.IO.MemoryStream(png),true);
					b.Tag="png";
					// A PNG that carries alpha keeps it; only one without alpha takes its lower left
					// color as transparent.
					if (!Image.IsAlphaPixelFormat(b.PixelFormat)) b.MakeTransparent();
					res.Add(b);
				}
				else throw new Exception(string.Format("Incorrect frame header=0x{0:X8} Offset=0x{1}",header,entry.Offset));
			}
			
			return res;
		}
		
		// GUI stuff
		public static void OpenSourceFile(string fname)
		{
			List<Bitmap> sprites;
			
			BinaryReader reader = null;
			
			try
			{
				// A file that cannot be opened is reported like one that cannot be read.
				reader = new BinaryReader(File.OpenRead(fname));
				sprites = IconExtractFrames(reader);
			}
			catch (Exception ex)
			{
				if (reader != null) reader.Close();
				MessageBox.Show(string.Format("File \"{0}\" open error: {1}",fname,ex.Message),"Error",MessageBoxButtons.OK,MessageBoxIcon.Error);
				return;
			}
			
			reader.Close();
			reader.Dispose();
			
			// Add new Node to TreeView
			var root = new TreeNode();
			// With no separator, LastIndexOf gives -1 and the whole name is kept.
			root.Text = fname.Substring(fname.LastIndexOf(Path.DirectorySeparatorChar)+1);
			root.ToolTipText = fname;
			root.ImageKey = "folder";
			root.Tag = sprites;
			
			for (int i = 0; i < sprites.Count; i++)
			{
				var sprite = sprites[i];
				
				var frame = new TreeNode();
				frame.Text = string.Format("frame{0}_{1}x{2}", i, sprite.Width, sprite.Height);
				frame.ImageKey = sprite.Tag.ToString();
				frame.SelectedImageKey = frame.ImageKey;
				frame.Tag = sprite;
				
				root.Nodes.Add(frame);
			}
			
			Sources.Nodes.Add(root);
		}
		
		// Save file name and format dialog for SaveButtons
		public static System.Tuple<string,System.Drawing.Imaging.ImageFormat> FrameSaveDialog()
		{
			Tuple<string,System.Drawing.Imaging.ImageFormat> res;
			
		var dlg = new SaveFileDialog();
			dlg.Title = "Select file name and format";
			dlg.Filter = "Portable Network Graphics (*.png)|*.png|Windows Bitmap (*.bmp)|*.bmp|Photo Picture (*.jpeg)|*.jpeg|Graphics Interchange (*.gif)|*.gif|Windows Icon (*.ico)|*.ico";
			
			System.Drawing.Imaging.ImageFormat fmt = null;
			
			if (dlg.ShowDialog().Equals(DialogResult.OK))
			{
				// FilterIndex is 1-based and must follow the order of the Filter string.
				switch (dlg.FilterIndex)
				{
					case 1:
						fmt = System.Drawing.Imaging.ImageFormat.Png;
						break;
					case 2:
						fmt = System.Drawing.Imaging.ImageFormat.Bmp;
						break;
					case 3:
						fmt = System.Drawing.Imaging.ImageFormat.Jpeg;
						break;
					case 4:
						fmt = System.Drawing.Imaging.ImageFormat.Gif;
						break;
					case 5:
						fmt = System.Drawing.Imaging.ImageFormat.Icon;
						break;
				}
				
				res = Tuple.Create(dlg.FileName,fmt);
			}
			else res = Tuple.Create(string.Empty, System.Drawing.Imaging.ImageFormat.MemoryBmp);
			
			
			dlg.Dispose();
			dlg = null;
			
			return res;
		}
		
		// Save a frame in the chosen format. GDI+ has no icon encoder, so an icon is written as an
		// ICO header with one entry that holds the frame as PNG.
		public static void SaveFrame(Bitmap frame, string fname, System.Drawing.Imaging.ImageFormat fmt)
		{
			if (!fmt.Equals(System.Drawing.Imaging.ImageFormat.Icon))
			{
				frame.Save(fname, fmt);
				return;
			}
			
			var png = new MemoryStream();
			frame.Save(png, System.Drawing.Imaging.ImageFormat.Png);
			
			using (var w = new BinaryWriter(File.Create(fname)))
			{
				w.Write((ushort)ICO_HEADER_RESERVE);
				w.Write((ushort)ICO_HEADER_TYPE);
				w.Write((ushort)1);
				w.Write((byte)frame.Width); // 0 if width=256
				w.Write((byte)frame.Height); // 0 if height=256
				w.Write((byte)0); // colors
				w.Write((byte)0); // reserved
				w.Write((ushort)1); // planes
				w.Write((ushort)32); // bits per pixel
				w.Write((uint)png.Length);
				w.Write((uint)(ICO_HEADER_SIZE + ICO_ENTRY_SIZE));
				w.Write(png.ToArray());
			}
		}
		
		// Events
		
		// Clear TreeView event
		public static void SourcesClearClick(object sender, EventArgs e)
		{
			SaveCurrent.Enabled = false;
			SaveAll.Enabled = false;
			
			Sources.Nodes.Clear();
			ImageView.Image = null;
		}
		
		// Preview chosen image
		public static void SourcesAfterSelect(object sender, TreeViewEventArgs e)
		{
			if (e.Node.Level > 0)
			{
				var frame = e.Node.Tag as Bitmap;
				// Checkerboard cells are 16x16 pixels
				
				var bmp = new Bitmap(ImageView.Width,ImageView.Height);
				var gr = Graphics.FromImage(bmp);
				
				// 16 cells of 16 pixels cover the 256x256 preview. Cells whose row and column
				// parity match are white.
				for (int i = 0; i < 16; i++)
				{
					for (int j = 0; j < 16; j++)
					{
						Color col = !(((i & 1) == 1) ^ ((j & 1) == 1)) ? Color.White : Color.LightGray;
						using (var brush = new SolidBrush(col)) gr.FillRectangle(brush, 16*i, 16*j, 16, 16);
					}
				}
				
				
				// Centers the frame. A frame larger than 256 gets a negative offset and is cropped
				// on both sides.
				gr.DrawImage(frame, (bmp.Width - frame.Width)/2, (bmp.Height - frame.Height)/2);
				
				var previous = ImageView.Image;
				// The new image is set before the old one is disposed, so the PictureBox never
				// shows a disposed image. The clone outlives bmp, which is disposed below.
				ImageView.Image = bmp.Clone() as Bitmap;
				
				if (previous != null) 
				{
					previous.Dispose();
					previous = null;
				}
				
				gr.Dispose();
				gr = null;
				bmp.Dispose();
				bmp = null;
			}
			
			// The save handlers rely on this: SaveCurrent reads a Bitmap from a frame node, and
			// SaveAll walks the children of a root node.
			SaveCurrent.Enabled = e.Node.Level > 0;
			SaveAll.Enabled = e.Node.Level == 0;
		}
		
		// Drag and drop some files on sources
		public static void SourcesDragEnter(object sender, DragEventArgs e)
		{
			e.Effect = DragDropEffects.All;
		}
		
		public static void SourcesDragDrop(object sender, DragEventArgs e)
		{
			var drag = e.Data.GetData(DataFormats.FileDrop) as string[];
			
			// Data that holds no files gives null and opens nothing.
			if (drag != null) foreach (var fname in drag) OpenSourceFile(fname);
		}
		
		// Browse open dialog
		public static void OpenSourceClick(object sender, EventArgs e)
		{
			var dlg = new OpenFileDialog();
			dlg.Title = "Select icon source file";
			dlg.Multiselect = true;
			dlg.Filter = "Windows Icon (*.ico)|*.ico";
			
			if (dlg.ShowDialog().Equals(DialogResult.OK)) 
			{
				foreach (var fname in dlg.FileNames) OpenSourceFile(fname);
			}
			
			dlg.Dispose();
			dlg = null;
		}
		
		// Save current image
		public static void SaveCurrentClick(object sender, EventArgs e)
		{
			var target = FrameSaveDialog();
			
			// An empty name means the dialog was cancelled.
			if (!string.IsNullOrEmpty(target.Item1))
			{
				var frame = Sources.SelectedNode.Tag as Bitmap;
				SaveFrame(frame, target.Item1, target.Item2);
			}
		}
		
		// Save all images of selected source node
		public static void SaveAllClick(object sender, EventArgs e)
		{
			var target = FrameSaveDialog();
			
			if (!string.IsNullOrEmpty(target.Item1))
			{
				var nodes = Sources.SelectedNode.Nodes;
				foreach(TreeNode node in nodes)
				{
					var frame = node.Tag as Bitmap;
					// Adds the node text before the extension. For example out.png becomes
					// out_frame0_16x16.png.
					SaveFrame(frame, target.Item1.Insert(target.Item1.LastIndexOf('.'),"_"+node.Text),target.Item2);
				}
			}
		}
		
		public static void Run()
		{
			var redmode=true;
			
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			
			MainForm = new Form();
			MainForm.Size = new System.Drawing.Size(537,340);
			MainForm.MinimumSize = new System.Drawing.Size(537,340);
			// Height is fixed at 340 and only the width can change, between 537 and 999.
			MainForm.MaximumSize = new System.Drawing.Size(999,340);
			MainForm.Icon = new System.Drawing.Icon( Assembly.GetEntryAssembly().GetManifestResourceStream("icon.ico"));
			MainForm.StartPosition = FormStartPosition.CenterScreen;
			MainForm.Text="IconExtract";
			
			// imagelist
			var imgs = new ImageList();
			imgs.ColorDepth = ColorDepth.Depth32Bit;
			imgs.ImageSize = new Size(16,16);
			imgs.Images.Add("folder", Image.FromStream(Assembly.GetEntryAssembly().GetManifestResourceStream("folder.png")));
			imgs.Images.Add("bmp", Image.FromStream(Assembly.GetEntryAssembly().GetManifestResourceStream("bmp.png")));
			imgs.Images.Add("png", Image.FromStream(Assembly.GetEntryAssembly().GetManifestResourceStream("png.png")));
			
			var mnu = new ContextMenuStrip();
			var mnuItem = new ToolStripMenuItem();
			mnuItem.Text="Clear";
			mnuItem.Image = Image.FromStream(Assembly.GetEntryAssembly().GetManifestResourceStream("clear.png"));
			mnuItem.Click += new EventHandler(SourcesClearClick);
			mnu.Items.Add(mnuItem);
			
			Sources = new TreeView();
			Sources.Location = new System.Drawing.Point(5,5);
			Sources.Size = new System.Drawing.Size(250,256);
			Sources.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			Sources.ItemHeight=18;
			Sources.ImageList=imgs;
			Sources.ContextMenuStrip=mnu;
			Sources.ShowRootLines=true;
			Sources.ShowPlusMinus = true;
			Sources.Scrollable=true;
			Sources.ShowNodeToolTips=true;
			Sources.AfterSelect += new TreeViewEventHandler(SourcesAfterSelect);
			Sources.AllowDrop = true;
			Sources.DragEnter += new DragEventHandler(SourcesDragEnter);
			Sources.DragDrop += new DragEventHandler(SourcesDragDrop);
			MainForm.Controls.Add(Sources);
			
			ImageView = new PictureBox();
			ImageView.Size = new Size(256,256);
			ImageView.Location = new Point(Sources.Left + Sources.Width + 5, Sources.Top);
			ImageView.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			ImageView.BackColor = System.Drawing.Color.White;
			MainForm.Controls.Add(ImageView);
			
			SaveAll = new Button();
			SaveAll.Size = new Size(80,24);
			SaveAll.Location = new Point(ImageView.Left + ImageView.Width - SaveAll.Width + 1, ImageView.Top + ImageView.Height + 10);
			SaveAll.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			SaveAll.Text = "  Save All";
			SaveAll.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			SaveAll.Image = System.Drawing.Image.FromStream(Assembly.GetEntryAssembly().GetManifestResourceStream("save.png"));
			SaveAll.Enabled=false;
			SaveAll.Click += new EventHandler(SaveAllClick);
			MainForm.Controls.Add(SaveAll);
			
			SaveCurrent = new Button();
			SaveCurrent.Size = new Size(SaveAll.Width,SaveAll.Height);
			SaveCurrent.Location = new Point(SaveAll.Left - SaveCurrent.Width - 5, SaveAll.Top);
			SaveCurrent.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			SaveCurrent.Text = "  Save";
			SaveCurrent.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			SaveCurrent.Image = System.Drawing.Image.FromStream(Assembly.GetEntryAssembly().GetManifestResourceStream("save.png"));
			SaveCurrent.Enabled=false;
			SaveCurrent.Click += new EventHandler(SaveCurrentClick);
			MainForm.Controls.Add(SaveCurrent);
			
			OpenSource = new Button();
			OpenSource.Size = new Size(SaveCurrent.Width,SaveCurrent.Height);
			OpenSource.Location = new Point(SaveCurrent.Left - SaveCurrent.Width - 5, SaveCurrent.Top);
			OpenSource.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			OpenSource.Text="  Open";
			OpenSource.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			OpenSource.Image = System.Drawing.Image.FromStream(Assembly.GetEntryAssembly().GetManifestResourceStream("open.png"));
			OpenSource.Click += new EventHandler(OpenSourceClick);
			MainForm.Controls.Add(OpenSource);
			
			// OpenWith redirection
			var args = System.Environment.GetCommandLineArgs();
			// args[0] is the program path. A first argument equal to the sentinel suppresses
			// opening any files.
			if (args.Length > 1 && redmode && args[1]!="[REDIRECTIOMODE]")
			{
				for (int i = 1; i < args.Length; i++)
				{
					// Files are opened before Application.Run so their nodes exist when the form
					// first shows.
					OpenSourceFile(args[i].Trim(new char[] {'\"'}));
				}
			}
			
			Application.Run(MainForm);
		}
	}
}
