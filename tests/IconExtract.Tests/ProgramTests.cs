using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace IconExtract
{
	public class ProgramTests
	{
		// An .ico file: header, one 16-byte entry per frame, then the frames one after another.
		static byte[] Ico(params byte[][] frames)
		{
			var ms = new MemoryStream();
			var w = new BinaryWriter(ms);
			w.Write((ushort)0);
			w.Write((ushort)1);
			w.Write((ushort)frames.Length);
			var offset = 6 + 16 * frames.Length;
			foreach (var frame in frames)
			{
				// Width, height, colors and reserved are not read back, so they stay 0.
				w.Write(0);
				w.Write((ushort)1);
				w.Write((ushort)0);
				w.Write((uint)frame.Length);
				w.Write((uint)offset);
				offset += frame.Length;
			}
			foreach (var frame in frames) w.Write(frame);
			return ms.ToArray();
		}

		// A bitmap frame: the 40-byte info header with the doubled height, then palette, pixel
		// and mask words, each written little-endian.
		static byte[] Bmp(int width, int height, int bits, params int[] words)
		{
			var ms = new MemoryStream();
			var w = new BinaryWriter(ms);
			w.Write(40);
			w.Write(width);
			w.Write(height * 2);
			w.Write((ushort)1);
			w.Write((ushort)bits);
			w.Write(new byte[24]);
			foreach (var word in words) w.Write(word);
			return ms.ToArray();
		}

		// A 2x2 4-bit frame. Palette 1 red, 2 lime, 3 blue. Rows are stored bottom-up with the
		// left pixel in the high nibble: bottom row 1,2, top row 3,0. The AND mask hides the
		// bottom right pixel.
		static byte[] PaletteFrame()
		{
			var words = new int[16 + 4];
			words[1] = Color.Red.ToArgb();
			words[2] = Color.Lime.ToArgb();
			words[3] = Color.Blue.ToArgb();
			words[16] = 0x12;
			words[17] = 0x30;
			words[18] = 0x40;
			return Bmp(2, 2, 4, words);
		}

		// A 1x2 32-bit frame, bottom pixel half transparent.
		static byte[] ArgbFrame()
		{
			return Bmp(1, 2, 32, Color.FromArgb(128, 10, 20, 30).ToArgb(), Color.FromArgb(255, 40, 50, 60).ToArgb());
		}

		// 2x1 frames: at 24 bits the pixels 1,2,3 and 4,5,6 as B,G,R bytes and 2 bytes of row
		// padding, at 16 bits white and red in 5 bits each.
		static byte[] RgbFrame()
		{
			return Bmp(2, 1, 24, 0x06010203, 0x0405);
		}

		static byte[] Rgb16Frame()
		{
			return Bmp(2, 1, 16, 0x7C007FFF);
		}

		static byte[] PngFrame()
		{
			var ms = new MemoryStream();
			new Bitmap(3, 3).Save(ms, System.Drawing.Imaging.ImageFormat.Png);
			return ms.ToArray();
		}

		static string IcoFile()
		{
			var path = Path.Combine(Path.GetTempPath(), "IconExtract.Tests.ico");
			File.WriteAllBytes(path, Ico(PaletteFrame(), ArgbFrame(), PngFrame()));
			return path;
		}

		// The controls that Program.Run makes and the handlers use.
		static void NewControls()
		{
			Program.Sources = new TreeView();
			Program.ImageView = new PictureBox();
			Program.ImageView.Size = new Size(256, 256);
			Program.SaveCurrent = new Button();
			Program.SaveAll = new Button();
		}

		// A missing file shows its error and leaves the program running.
		[Theory]
		[InlineData("[REDIRECTIOMODE]")]
		[InlineData("missing.ico")]
		public void StartOpensTheWindow(string argument)
		{
			var exe = typeof(Program).Assembly.Location;
			var process = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" " + argument) { UseShellExecute = false });
			try
			{
				// A missing resource or control fails before Application.Run and ends the process.
				Assert.False(process.WaitForExit(5000));
			}
			finally
			{
				if (!process.HasExited) process.Kill();
			}
		}

		[Fact]
		public void ExtractsPaletteArgbRgbAndPngFrames()
		{
			var frames = Program.IconExtractFrames(new BinaryReader(new MemoryStream(Ico(PaletteFrame(), ArgbFrame(), PngFrame(), RgbFrame(), Rgb16Frame()))));

			Assert.Equal(5, frames.Count);
			var pal = frames[0];
			Assert.Equal("bmp", pal.Tag);
			Assert.Equal(Color.Blue.ToArgb(), pal.GetPixel(0, 0).ToArgb());
			Assert.Equal(Color.Black.ToArgb(), pal.GetPixel(1, 0).ToArgb());
			Assert.Equal(Color.Red.ToArgb(), pal.GetPixel(0, 1).ToArgb());
			Assert.Equal(0, pal.GetPixel(1, 1).A);

			var argb = frames[1];
			Assert.Equal("bmp", argb.Tag);
			Assert.Equal(Color.FromArgb(255, 40, 50, 60), argb.GetPixel(0, 0));
			Assert.Equal(Color.FromArgb(128, 10, 20, 30), argb.GetPixel(0, 1));

			Assert.Equal("png", frames[2].Tag);
			Assert.Equal(new Size(3, 3), frames[2].Size);

			Assert.Equal(Color.FromArgb(1, 2, 3), frames[3].GetPixel(0, 0));
			Assert.Equal(Color.FromArgb(4, 5, 6), frames[3].GetPixel(1, 0));
			Assert.Equal(Color.White.ToArgb(), frames[4].GetPixel(0, 0).ToArgb());
			Assert.Equal(Color.Red.ToArgb(), frames[4].GetPixel(1, 0).ToArgb());
		}

		[Fact]
		public void SavesIconAsIcoFile()
		{
			var frame = new Bitmap(2, 3);
			frame.SetPixel(1, 0, Color.Red);
			var path = Path.Combine(Path.GetTempPath(), "IconExtract.Tests.saved.ico");

			Program.SaveFrame(frame, path, System.Drawing.Imaging.ImageFormat.Icon);

			using (var reader = new BinaryReader(File.OpenRead(path)))
			{
				var saved = Assert.Single(Program.IconExtractFrames(reader));
				Assert.Equal(new Size(2, 3), saved.Size);
				Assert.Equal(Color.Red.ToArgb(), saved.GetPixel(1, 0).ToArgb());
			}
		}

		public static IEnumerable<object[]> BadFiles()
		{
			var header = new byte[23];
			header[2] = 2;
			var beyond = Ico(ArgbFrame());
			beyond[18] = 0xFF;
			var manyEntries = Ico(ArgbFrame());
			manyEntries[4] = 9;
			yield return new object[] { new byte[22], "Invalid file length=22." };
			yield return new object[] { header, "Invalid Header." };
			yield return new object[] { manyEntries, "Invalid file length=" };
			yield return new object[] { beyond, "Incorrect Offset=" };
			yield return new object[] { Ico(new byte[8]), "Incorrect frame header=" };
			yield return new object[] { Ico(Bmp(1, 1, 2, new int[8])), "Invalid bitmap frame" };
			yield return new object[] { Ico(Bmp(1, 100, 32, 0)), "Invalid bitmap frame" };
		}

		[Theory]
		[MemberData(nameof(BadFiles))]
		public void RejectsBadFiles(byte[] file, string message)
		{
			var ex = Assert.Throws<Exception>(() => Program.IconExtractFrames(new BinaryReader(new MemoryStream(file))));
			Assert.StartsWith(message, ex.Message);
		}

		[Fact]
		public void OpenSourceFileAddsFileWithFrames()
		{
			NewControls();
			var path = IcoFile();

			Program.OpenSourceFile(path);

			var root = Assert.Single(Program.Sources.Nodes.Cast<TreeNode>());
			Assert.Equal(Path.GetFileName(path), root.Text);
			Assert.Equal(path, root.ToolTipText);
			Assert.Equal(new[] { "frame0_2x2 bmp", "frame1_1x2 bmp", "frame2_3x3 png" }, root.Nodes.Cast<TreeNode>().Select(n => n.Text + " " + n.ImageKey));
		}

		[Fact]
		public void SelectingPreviewsFrameAndEnablesSaving()
		{
			NewControls();
			Program.OpenSourceFile(IcoFile());
			var root = Program.Sources.Nodes[0];

			Program.SourcesAfterSelect(null, new TreeViewEventArgs(root.Nodes[0]));

			Assert.True(Program.SaveCurrent.Enabled);
			Assert.False(Program.SaveAll.Enabled);
			var preview = (Bitmap)Program.ImageView.Image;
			Assert.Equal(Color.White.ToArgb(), preview.GetPixel(0, 0).ToArgb());
			Assert.Equal(Color.LightGray.ToArgb(), preview.GetPixel(16, 0).ToArgb());
			// The 2x2 frame is centred at 127,127.
			Assert.Equal(Color.Blue.ToArgb(), preview.GetPixel(127, 127).ToArgb());

			Program.SourcesAfterSelect(null, new TreeViewEventArgs(root));

			Assert.False(Program.SaveCurrent.Enabled);
			Assert.True(Program.SaveAll.Enabled);
		}

		[Fact]
		public void ClearEmptiesTreeAndPreview()
		{
			NewControls();
			Program.OpenSourceFile(IcoFile());
			Program.SourcesAfterSelect(null, new TreeViewEventArgs(Program.Sources.Nodes[0].Nodes[0]));

			Program.SourcesClearClick(null, EventArgs.Empty);

			Assert.Empty(Program.Sources.Nodes);
			Assert.Null(Program.ImageView.Image);
			Assert.False(Program.SaveCurrent.Enabled);
			Assert.False(Program.SaveAll.Enabled);
		}
	}
}
