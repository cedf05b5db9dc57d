/*
 * Runs the example form through paths that end in native Windows calls: playing click sounds,
 * painting with visual themes and accepting a file dropped from outside the program. Each test
 * checks the visible result, such as the selection or the new item. Every test builds a fresh
 * form, runs its check with ExampleProgramTests.Run, and deletes any temporary file after the form
 * has closed.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using GallaVio.Examples.WinForms.ButtonBar;
using Xunit;

namespace GallaVio.Windows.Controls.Tests
{
	/// <summary>
	/// Calls that reach Windows itself, run through the stand-in of stubs/win32.
	/// </summary>
	public class Win32StandInTests
	{
		[Fact]
		public void GroupClickPlaysTheClickSound()
		{
			// Writes a short sound file from fixed bytes under a temporary .wav name and sets it
			// as both the group and the item click sound. A click on a group must still select
			// that group.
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
				ExampleProgramTests.Click(bar, ExampleProgramTests.Find(bar, bar.Groups[1]), MouseButtons.Left);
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
				// The Themes menu turns on UseThemes. Drawing the bar to a bitmap with themes on
				// must complete without throwing.
				ExampleProgramTests.Field<MenuItem>(form, "mnuToolsThemes").PerformClick();
				Assert.True(bar.UseThemes);
				using (Bitmap image = new Bitmap(bar.Width, bar.Height))
					bar.DrawToBitmap(image, new Rectangle(Point.Empty, bar.Size));
			});
		}

		[Fact]
		public void FileDroppedOnAGroupAboveTheSelectedOneIsAcceptedAndAppended()
		{
			string file = Path.GetTempFileName();
			frmMain form = new frmMain();
			ExampleProgramTests.Run(form, delegate
			{
				ButtonBar bar = ExampleProgramTests.Field<ButtonBar>(form, "buttonBar1");
				ButtonBar.Group group = bar.Groups[0];
				// Removing one item from each group lowers the total from six to four and leaves
				// the first group with three items. The dropped file can therefore be appended as
				// its fourth item within the trial limits.
				group.Items.Remove(group.Items[3]);
				bar.Groups[1].Items.Remove(bar.Groups[1].Items[0]);
				// With Web selected, the first group's header lies above the selected group, and
				// the drop is aimed at that header.
				bar.Groups[1].Selected = true;
				Point p = bar.PointToScreen(ExampleProgramTests.Find(bar, group));
				// As Mono's X11 drop holds it, from a file manager that offers Copy alone.
				DataObject data = new DataObject(DataFormats.FileDrop, new string[] { file });
				data.SetData("FileName", file);
				DragEventArgs over = new DragEventArgs(data, 0, p.X, p.Y, DragDropEffects.Copy, DragDropEffects.None);
				ExampleProgramTests.Call(bar, "OnDragOver", over);
				// The drag-over must choose Copy, the only effect this drag allows.
				Assert.Equal(DragDropEffects.Copy, over.Effect);
				ExampleProgramTests.Call(bar, "OnDragDrop", new DragEventArgs(data, 0, p.X, p.Y, DragDropEffects.Copy, DragDropEffects.Copy));
				Assert.Equal(4, group.Items.Count);
				ButtonBar.Item item = group.Items[3];
				// The new item takes the file name without its extension as its text, and the full
				// path as both its Tag and its ToolTipText.
				Assert.Equal(Path.GetFileNameWithoutExtension(file), item.Text);
				Assert.Equal(file, item.Tag);
				Assert.Equal(file, item.ToolTipText);
			});
			File.Delete(file);
		}
	}
}
