using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using GallaVio.Examples.WinForms.ButtonBar;
using Xunit;

namespace GallaVio.Windows.Controls.Tests
{
	/// <summary>
	/// Jobs that reach Windows itself, run through the stand-in of stubs/win32.
	/// </summary>
	public class Win32StandInTests
	{
		static void Raise(Control control, string method, EventArgs e)
		{
			typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { e });
		}

		static Point Header(ButtonBar.Group group)
		{
			Rectangle bounds = ExampleProgramTests.Field<Rectangle>(group, "cachedBounds");
			return new Point(bounds.X + bounds.Width / 2, bounds.Y + bounds.Height / 2);
		}

		[Fact]
		public void GroupClickPlaysTheClickSound()
		{
			string wav = Path.GetTempFileName() + ".wav";
			File.WriteAllBytes(wav, new byte[] { 82, 73, 70, 70, 36, 0, 0, 0, 87, 65, 86, 69, 102, 109, 116, 32, 16, 0, 0, 0, 1, 0, 1, 0, 64, 31, 0, 0, 64, 31, 0, 0, 1, 0, 8, 0, 100, 97, 116, 97, 0, 0, 0, 0 });
			frmMain form = new frmMain();
			ExampleProgramTests.Run(form, delegate
			{
				ButtonBar bar = ExampleProgramTests.Field<ButtonBar>(form, "buttonBar1");
				bar.GroupClickSound = wav;
				bar.ItemClickSound = wav;
				Assert.Equal(wav, bar.GroupClickSound);
				bar.Refresh();
				Point p = Header(bar.Groups[1]);
				Raise(bar, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0));
				Raise(bar, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0));
				Assert.Same(bar.Groups[1], bar.SelectedGroup);
			});
			File.Delete(wav);
		}

		[Fact]
		public void UseXPThemesPaintsTheBar()
		{
			frmMain form = new frmMain();
			ExampleProgramTests.Run(form, delegate
			{
				ButtonBar bar = ExampleProgramTests.Field<ButtonBar>(form, "buttonBar1");
				ExampleProgramTests.Field<MenuItem>(form, "mnuToolsThemes").PerformClick();
				Assert.True(bar.UseThemes);
				using (Bitmap image = new Bitmap(bar.Width, bar.Height))
					bar.DrawToBitmap(image, new Rectangle(Point.Empty, bar.Size));
			});
		}

		[Fact]
		public void FileDroppedOnAGroupBecomesAnItem()
		{
			string file = Path.GetTempFileName();
			frmMain form = new frmMain();
			ExampleProgramTests.Run(form, delegate
			{
				ButtonBar bar = ExampleProgramTests.Field<ButtonBar>(form, "buttonBar1");
				ButtonBar.Group group = bar.Groups[1];
				group.Items.Remove(group.Items[0]);
				bar.Refresh();
				Point p = bar.PointToScreen(Header(group));
				DataObject data = new DataObject("FileName", new string[] { file });
				Raise(bar, "OnDragDrop", new DragEventArgs(data, 0, p.X, p.Y, DragDropEffects.All, DragDropEffects.Link));
				ButtonBar.Item item = group.Items[group.Items.Count - 1];
				Assert.Equal(Path.GetFileNameWithoutExtension(file), item.Text);
				Assert.Equal(file, item.Tag);
				Assert.Equal(file, item.ToolTipText);
			});
			File.Delete(file);
		}
	}
}
