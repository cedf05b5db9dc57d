/*
 * Drives the example program's main form through its menus, mouse, tabs and drag and drop, then
 * checks the ButtonBar it hosts and the lines it writes to the Events list. Each test goes through
 * Example, which opens a fresh form in a message loop with Run and hands the check the form and
 * its already painted bar. Mouse input is simulated by calling the bar's protected OnMouse and
 * OnDrag handlers through reflection, at points that Find locates by hit testing. Message boxes
 * are answered by the shared Answer timer. Private fields of the form and the bar are read by
 * name, so renaming any of them breaks these tests.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using GallaVio.Examples.WinForms.ButtonBar;
using Xunit;
using static GallaVio.Windows.Controls.Tests.ExampleProgramTests;

namespace GallaVio.Windows.Controls.Tests
{
	/// <summary>
	/// The example program's menus, mouse and tabs driving the control.
	/// </summary>
	public class ExampleMenusAndMouseTests
	{
		/// <summary>
		/// The check runs once the form is shown. Any exception it throws is rethrown by Run after
		/// the form closes, so the test fails.
		/// </summary>
		static void Example(Action<frmMain, ButtonBar> check)
		{
			frmMain form = new frmMain();
			Run(form, delegate { check(form, Bar(form)); });
		}

		[Fact]
		public void ClickingAGroupHeaderSelectsItAndLogsTheClick()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				// Find returns a point 4 pixels below the first row that hit testing maps to the
				// header, so the simulated click lands inside it.
				Click(bar, Find(bar, bar.Groups[1]), MouseButtons.Left);
				Assert.Same(bar.Groups[1], bar.SelectedGroup);
				// LastLog reads row 0. New messages are put at the top of the Events list, so row
				// 0 is the newest line, here the mouse-up log. Row 1 holds the click message
				// logged just before it.
				Assert.Equal("Web Shortcuts group: Left button up.", LastLog(form));
				Assert.Equal("Web Shortcuts group clicked", Field<ListView>(form, "listView1").Items[1].SubItems[1].Text);
				// The small-icons menu mark follows the view of the selected group, and Web
				// Shortcuts is designed with small icons.
				Assert.True(Field<MenuItem>(form, "mnuToolsViewSmallIcons").Checked);

				// A click that selects a group repaints its header only into a back buffer that
				// the selection left in place.
				Menu(form, "mnuToolsStyleVisualStudio");
				for (int i = 0; i < 20; i++)
				{
					// i % 2 gives 0, 1, 0, 1, and so on. Every one of the twenty clicks therefore
					// switches to the other group, and each switch must take effect.
					Click(bar, Find(bar, bar.Groups[i % 2]), MouseButtons.Left);
					Assert.Same(bar.Groups[i % 2], bar.SelectedGroup);
				}
			});
		}

		[Fact]
		public void ClickingAnItemSelectsItAndStayDownChangesItsLook()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				// In the designed form, item 2 of the first group is Calendar.
				ButtonBar.Item calendar = bar.Groups[0].Items[2];
				Point p = Find(bar, calendar);
				Click(bar, p, MouseButtons.Left);
				Assert.Equal("Calendar item clicked - Calendar is selected item", Field<ListView>(form, "listView1").Items[1].SubItems[1].Text);
				// The pixel is sampled 10 pixels below the click point, still on Calendar. It is
				// compared before and after Items Stay Down is turned on, so the selected item
				// must be drawn differently.
				Color plain = Pixel(bar, p.X, p.Y + 10);
				Menu(form, "mnuToolsItemsStayDown");
				Assert.True(bar.ItemsStayDownWithClick);
				Assert.NotEqual(plain, Pixel(bar, p.X, p.Y + 10));
			});
		}

		static Color Pixel(ButtonBar bar, int x, int y)
		{
			// First moves the mouse to the bottom-left pixel of the bar, so the sample is taken
			// after the hover state set by any earlier move has been replaced. The bar is then
			// drawn to a bitmap and the pixel is read.
			Call(bar, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, 0, bar.Height - 1, 0));
			using (Bitmap image = new Bitmap(bar.Width, bar.Height))
			{
				bar.DrawToBitmap(image, new Rectangle(Point.Empty, bar.Size));
				return image.GetPixel(x, y);
			}
		}

		[Fact]
		public void ArrowsAndWheelScrollTheItemsOneAtATime()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				// At 260 pixels the form is too short to show every item. The Refresh paints the
				// bar so the scroll arrows get their bounds before those bounds are read.
				form.Height = 260;
				bar.Refresh();
				Rectangle down = Field<Rectangle>(bar, "downArrowBounds");
				Assert.NotEqual(Rectangle.Empty, down);
				Point p = new Point(down.X + down.Width / 2, down.Y + down.Height / 2);
				// Pressing the down arrow starts the repeat timer, and releasing it stops the
				// timer. No message is pumped between the two calls, so the timer never ticks, and
				// the one-item step from ButtonBar Today to Inbox (1) comes from the press alone.
				Call(bar, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0));
				Assert.True(Field<Timer>(bar, "scrollRepeatTimer").Enabled);
				Call(bar, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0));
				Assert.False(Field<Timer>(bar, "scrollRepeatTimer").Enabled);
				Assert.Equal("Inbox (1)", bar.GetFirstVisible().Text);
				Assert.Equal("ButtonBar Shortcuts items scrolled down - top item now 'Inbox (1)'", LastLog(form));

				Rectangle up = Field<Rectangle>(bar, "upArrowBounds");
				Click(bar, new Point(up.X + up.Width / 2, up.Y + up.Height / 2), MouseButtons.Left);
				Assert.Equal("ButtonBar Today", bar.GetFirstVisible().Text);

				// A wheel delta of −120 is one notch toward the user. It scrolls down by exactly
				// one item, with the same log line as the arrow.
				Call(bar, "OnMouseWheel", new MouseEventArgs(MouseButtons.None, 0, 50, 150, -120));
				Assert.Equal("Inbox (1)", bar.GetFirstVisible().Text);
				Assert.Equal("ButtonBar Shortcuts items scrolled down - top item now 'Inbox (1)'", LastLog(form));

				// Before the bar paints again after a resize there is no items image to scroll by.
				form.Height = 230;
				bar.Groups[0].Items[2].EnsureVisible();
				Assert.Equal("Inbox (1)", bar.GetFirstVisible().Text);
				// An item that reaches just below the item area is scrolled fully into view.
				bar.Refresh();
				bar.Groups[0].Items[2].EnsureVisible();
				Assert.Equal("Calendar", bar.GetFirstVisible().Text);

				// Items removed or cleared from under the scroll, or the groups cleared, leave the
				// group selected next at its top.
				bar.Groups[0].Items.RemoveAt(3);
				bar.Groups[0].Items.RemoveAt(2);
				Assert.Equal("ButtonBar Today", bar.GetFirstVisible().Text);
				bar.Refresh();
				bar.Groups[0].Items[1].EnsureVisible();
				bar.Groups[0].Items.Clear();
				bar.Groups[0].Items.Add(new ButtonBar.Item("Memo"));
				Assert.Equal("Memo", bar.GetFirstVisible().Text);
				bar.Groups[0].Items.Add(new ButtonBar.Item("Note"));
				bar.Refresh();
				bar.Groups[0].Items[1].EnsureVisible();
				Assert.Equal("Note", bar.GetFirstVisible().Text);
				bar.Groups.Clear();
				// The group is built with selected index 0. In the emptied bar it becomes the
				// selected group, and its first item is at the top.
				bar.Groups.Add(new ButtonBar.Group("Notes", 0, new ButtonBar.Item[] { new ButtonBar.Item("Memo"), new ButtonBar.Item("Note") }));
				Assert.Equal("Memo", bar.GetFirstVisible().Text);
			});
		}

		[Fact]
		public void GetMenusReportTheSelectionOrItsAbsence()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				// OK closes each information box the menus show, and the list collects the box
				// texts in order. Of the eight menu clicks, the two Clear menus show no box, so
				// six texts come back.
				List<string> texts = Answer(form, DialogResult.OK);
				Menu(form, "mnuToolsGetSelectedGroup");
				Menu(form, "mnuToolsGetSelectedItem");
				Menu(form, "mnuToolsGetFirstVisibleItem");
				Menu(form, "mnuContextToolbarClearItem");
				Menu(form, "mnuToolsGetSelectedItem");
				Menu(form, "mnuToolsGetFirstVisibleItem");
				Menu(form, "mnuContextToolbarClearGroup");
				Menu(form, "mnuToolsGetSelectedGroup");
				Assert.Equal(new string[] {
					"Selected group is 'ButtonBar Shortcuts'", "Selected item is 'Deleted Items'", "First Visible item is 'ButtonBar Today'",
					"No selected item within the group", "No items available", "No selected group" }, texts);
			});
		}

		[Fact]
		public void EachStyleRestylesAndPaintsTheBarAndItsMenuMarks()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				// The two arrays are parallel: menu i must set style i. The loop ends on
				// OutlookXP, which leaves stay-down off and single-group view on.
				string[] menus = { "mnuToolsStyleOutlook", "mnuToolsStyleVisualStudio", "mnuToolsStyleOfficeXP", "mnuToolsStyleOffice", "mnuToolsStyleOutlookXP" };
				ButtonBarStyle[] styles = { ButtonBarStyle.Outlook, ButtonBarStyle.VisualStudio, ButtonBarStyle.OfficeXP, ButtonBarStyle.Office, ButtonBarStyle.OutlookXP };
				for (int i = 0; i < menus.Length; i++)
				{
					Menu(form, menus[i]);
					Assert.Equal(styles[i], bar.Style);
					Assert.True(Field<MenuItem>(form, menus[i]).Checked);
					Assert.Equal(bar.ItemsStayDownWithClick, Field<MenuItem>(form, "mnuToolsItemsStayDown").Checked);
					// A point 3 pixels from the left edge and 40 above the bottom is expected to
					// show bare background in every style, so its colour must equal BackColor.
					Assert.Equal(bar.BackColor.ToArgb(), Pixel(bar, 3, bar.Height - 40).ToArgb());
				}
				Assert.True(bar.ItemsStayDownWithClick == false && bar.ShowSingleGroup);
			});
		}

		[Fact]
		public void ViewMenuAndToggleMenusSetTheControl()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				Menu(form, "mnuToolsViewSmallIcons");
				Assert.Equal(ButtonBarView.SmallIcons, bar.SelectedGroup.View);
				Menu(form, "mnuToolsViewLargeIcons");
				Assert.Equal(ButtonBarView.LargeIcons, bar.SelectedGroup.View);
				// Each toggle menu flips its setting once. From the example's starting state this
				// turns ShowSingleGroup off and turns on the three item behaviours.
				foreach (string menu in new string[] { "mnuToolsShowSingleGroup", "mnuToolsItemsStayDown", "mnuToolsItemsMove", "mnuToolsItemsRaise" })
					Menu(form, menu);
				Assert.False(bar.ShowSingleGroup);
				Assert.True(bar.ItemsStayDownWithClick && bar.ItemsMoveWithClick && bar.ItemsRaiseWithHover);
			});
		}

		[Fact]
		public void Group2HostsTheTreeViewWhileSelectedAndThroughARename()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				TreeView tree = Field<TreeView>(form, "treeView1");
				// The Container menu gives the second group treeView1 as its child control.
				// Clicking the menu a second time at the end takes the control away again, which
				// leaves the tree with no parent.
				Menu(form, "mnuToolsContainer");
				bar.Groups[1].Selected = true;
				bar.Refresh();
				Assert.Same(bar, tree.Parent);
				Assert.True(tree.Visible);
				// The hosted tree lies below the Web Shortcuts header, so the header's hit point
				// is above the tree's top.
				Assert.True(Find(bar, bar.Groups[1]).Y < tree.Top);

				// Escape in the editor cancels the rename. The editor is removed from the bar, and
				// the tree remains hosted in it.
				bar.Groups[0].BeginEdit();
				Call(bar.Controls["editor"], "OnKeyUp", new KeyEventArgs(Keys.Escape));
				Assert.Same(bar, tree.Parent);
				Assert.Null(bar.Controls["editor"]);

				// Selecting the first group hides the tree but keeps it in the bar until the menu
				// detaches it.
				bar.Groups[0].Selected = true;
				bar.Refresh();
				Assert.False(tree.Visible);
				Menu(form, "mnuToolsContainer");
				Assert.Null(bar.Groups[1].ChildControl);
				Assert.Null(tree.Parent);
			});
		}

		/// <summary>
		/// Starts an edit with beginEdit, types text into the TextBox the bar adds under the name
		/// "editor", and commits it with Enter through OnKeyUp.
		/// </summary>
		static void Rename(ButtonBar bar, Action beginEdit, string text)
		{
			beginEdit();
			TextBox editor = (TextBox)bar.Controls["editor"];
			editor.Text = text;
			Call(editor, "OnKeyUp", new KeyEventArgs(Keys.Enter));
		}

		/// <summary>
		/// What a right button release on a group header hands the example before its menu shows.
		/// </summary>
		static void RightClick(frmMain form, ButtonBar bar, ButtonBar.Group group)
		{
			// Calls the form's handler directly with a zero position. This sets which group the
			// context menus act on without hit testing and without showing the menu.
			Call(form, "buttonBar1_GroupMouseUp", bar, new ButtonBar.GroupMouseEventArgs(group, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)));
		}

		[Fact]
		public void GroupMenuRenamesAsksAndDisablesAndDeletes()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				ButtonBar.Group web = bar.Groups[1];
				RightClick(form, bar, web);
				// Answering No to the rename question keeps the old text. The question names both
				// the old name and the new one.
				List<string> texts = Answer(form, DialogResult.No);
				Rename(bar, delegate { Menu(form, "mnuContextGroupRename"); }, "Links");
				Assert.Equal("Web Shortcuts", web.Text);
				Assert.Equal("Allow renaming of group 'Web Shortcuts' to 'Links' ?", texts[0]);

				Menu(form, "mnuContextGroupEnabled");
				Assert.False(web.Enabled);
				// A disabled group ignores the click, so the first group stays selected. Enabling
				// the group again from the same menu lets the next click select it.
				Click(bar, Find(bar, web), MouseButtons.Left);
				Assert.Same(bar.Groups[0], bar.SelectedGroup);
				RightClick(form, bar, web);
				Menu(form, "mnuContextGroupEnabled");
				Click(bar, Find(bar, web), MouseButtons.Left);
				Assert.Same(web, bar.SelectedGroup);

				RightClick(form, bar, bar.Groups[0]);
				// Yes confirms deleting the first group. Web, which moves into first place, stays
				// the selected group.
				Answer(form, DialogResult.Yes);
				Menu(form, "mnuContextGroupDelete");
				Assert.Single(bar.Groups);
				Assert.Same(web, bar.SelectedGroup);

				// Deleting the selected first group selects the group that moves into its place,
				// whose items then take clicks.
				bar.Groups.Add(new ButtonBar.Group("Notes", 0, new ButtonBar.Item[] { new ButtonBar.Item("Memo") }));
				bar.Refresh();
				Call(bar, "OnMouseLeave", EventArgs.Empty);
				RightClick(form, bar, web);
				Menu(form, "mnuContextGroupDelete");
				Assert.True(bar.Groups[0].Selected);
				Click(bar, Find(bar, bar.Groups[0].Items[0]), MouseButtons.Left);
				Assert.Equal("Memo item clicked - Memo is selected item", Field<ListView>(form, "listView1").Items[1].SubItems[1].Text);

				// The last group deleted while its mouse release is handled, as a menu shown there
				// does, leaves an empty bar.
				ButtonBar.Group notes = bar.Groups[0];
				// The handler removes the group inside the GroupMouseUp event that this click
				// raises. The bar must then finish handling the release with no groups left.
				bar.GroupMouseUp += delegate { bar.Groups.Remove(notes); };
				Click(bar, Find(bar, notes), MouseButtons.Left);
				Assert.Empty(bar.Groups);
			});
		}

		[Fact]
		public void ItemMenuRenamesDisablesAndDeletes()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				ButtonBar.Item calendar = bar.Groups[0].Items[2];
				// A right-button release passed straight to the form's item handler makes the item
				// menus act on Calendar, as its context menu would.
				Call(form, "buttonBar1_ItemMouseUp", bar, new ButtonBar.ItemMouseEventArgs(calendar, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)));
				Answer(form, DialogResult.Yes);
				// Yes approves the rename question. The trailing spaces typed after "Diary" are
				// trimmed before the text is stored.
				Rename(bar, delegate { Menu(form, "mnuContextRenameItem"); }, "Diary  ");
				Assert.Equal("Diary", calendar.Text);
				Assert.Null(bar.Controls["editor"]);

				Menu(form, "mnuContextItemEnabled");
				Assert.False(calendar.Enabled);
				Menu(form, "mnuContextItemDelete");
				Assert.False(bar.Groups[0].Items.Contains(calendar));
				// Deleted Items was already the selected item, and it stays selected even though
				// its index drops by one.
				Assert.Equal("Deleted Items", bar.Groups[0].SelectedItem.Text);
			});
		}

		[Fact]
		public void DraggingMovesOrWithCtrlCopiesGroupsAndItems()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				// In DragEventArgs.KeyState, 8 is the Ctrl flag, so dragging a group over another
				// group offers Copy. A key state of 0 in the following drop makes it a move.
				Assert.Equal(DragDropEffects.Copy, Drag(bar, "OnDragOver", new DataObject(bar.Groups[1]), bar.Groups[0], 8));
				Assert.Equal("ButtonBar Shortcuts group: drag over - group 'Web Shortcuts'.", LastLog(form));
				Drop(bar, new DataObject(bar.Groups[1]), bar.Groups[0], 0);
				ButtonBar.Group web = bar.Groups[0], mail = bar.Groups[1];
				Assert.Equal("Web Shortcuts|ButtonBar Shortcuts", web.Text + "|" + mail.Text);
				// After the move, Web Shortcuts stands first and the selection stays with the mail
				// group, now at index 1.
				Assert.Same(mail, bar.SelectedGroup);

				// A move that the full group refuses leaves the item in its own group.
				Assert.ThrowsAny<Exception>(() => Drop(bar, new DataObject(web.Items[1]), mail, 0));
				Assert.Equal("Component Source", web.Items[1].Text);

				// Removing a mail item brings the total to five, below the trial limits of six
				// items and four per group. The Ctrl copy brings the total back to six. The
				// following plain drop is a move, so the total stays six while web reaches four
				// items.
				mail.Items.Remove(mail.Items[3]);
				Drop(bar, new DataObject(mail.Items[2]), web, 8);
				Assert.Equal("Calendar", web.Items[2].Text);
				Assert.Equal(3, mail.Items.Count);
				Drop(bar, new DataObject(mail.Items[2]), web, 0);
				Assert.Equal(2, mail.Items.Count);
				Assert.Equal(4, web.Items.Count);

				// From another bar, Shift moves the group out of that bar.
				bar.Groups.Remove(web);
				using (ButtonBar other = new ButtonBar())
				{
					other.Groups.Add(new ButtonBar.Group("Other"));
					// 4 is the Shift flag. With web removed, the bar holds one group, so it can
					// take the group from the other bar; once it holds two, the next move is
					// refused.
					Drop(bar, new DataObject(other.Groups[0]), mail, 4);
					Assert.Empty(other.Groups);
					Assert.Equal("Other", bar.Groups[0].Text);
					// A full bar refuses the move, and the group stays in its own bar.
					other.Groups.Add(new ButtonBar.Group("Kept"));
					Assert.ThrowsAny<Exception>(() => Drop(bar, new DataObject(other.Groups[0]), mail, 4));
					Assert.Single(other.Groups);
				}

				// Held over a disabled group, or over a bar without groups, a drag selects nothing.
				bar.Groups[0].Enabled = false;
				Drag(bar, "OnDragOver", new DataObject(mail.Items[0]), bar.Groups[0], 0);
				// The drag is held over the disabled group for 900 ms between two drag-overs. The
				// selection must still be mail afterwards.
				System.Threading.Thread.Sleep(900);
				Drag(bar, "OnDragOver", new DataObject(mail.Items[0]), bar.Groups[0], 0);
				Assert.Same(mail, bar.SelectedGroup);
				bar.Groups.Clear();
				// A file drag over a bar without groups must return without throwing.
				Call(bar, "OnDragOver", new DragEventArgs(new DataObject(DataFormats.FileDrop, new string[] { "a.txt" }), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None));
			});
		}

		static void Drop(ButtonBar bar, DataObject data, ButtonBar.Group target, int keyState)
		{
			Drag(bar, "OnDragDrop", data, target, keyState);
		}

		/// <summary>
		/// Converts the target's hit point to screen coordinates, as DragEventArgs carries them. It
		/// then builds arguments that allow every effect, calls the named handler and returns the
		/// effect the handler chose.
		/// </summary>
		static DragDropEffects Drag(ButtonBar bar, string step, DataObject data, ButtonBar.Group target, int keyState)
		{
			Point p = bar.PointToScreen(Find(bar, target));
			DragEventArgs e = new DragEventArgs(data, keyState, p.X, p.Y, DragDropEffects.All, DragDropEffects.None);
			Call(bar, step, e);
			return e.Effect;
		}

		[Fact]
		public void FlashAndColourSchemesRepaintTheBar()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				Field<TabControl>(form, "tabControl1").SelectedIndex = 1;
				Field<Button>(form, "btnFlashSelectedGroup").PerformClick();
				Point header = Find(bar, bar.Groups[0]);
				// One flash tick is invoked directly instead of waiting for the timer, and it
				// turns the header red: red above 200 and blue below 100. Calling Flash again
				// returns the header to GroupBackColor.
				Call(bar.Groups[0], "OnFlashTick", null, EventArgs.Empty);
				Color flash = Pixel(bar, 5, header.Y);
				Assert.True(flash.R > 200 && flash.B < 100, flash.ToString());
				bar.Groups[0].Flash();
				Assert.Equal(bar.GroupBackColor.ToArgb(), Pixel(bar, 5, header.Y).ToArgb());

				ComboBox colours = Field<ComboBox>(form, "cmbColors");
				// Colour scheme 2 sets LightCoral with a BackwardDiagonal fill. Scheme 0 restores
				// the system Control colour and sets the group fill back to Inherit.
				colours.SelectedIndex = 2;
				Assert.Equal(Color.LightCoral, bar.BackColor);
				Assert.Equal(FillStyle.BackwardDiagonal, bar.BackFillStyle);
				colours.SelectedIndex = 0;
				Assert.Equal(FillStyle.Inherit, bar.GroupBackFillStyle);
				Assert.Equal(SystemColors.Control, bar.BackColor);
			});
		}

		[Fact]
		public void EventsTabKeepsTheNewest50AndTooltipsFollowTheMouse()
		{
			Example(delegate(frmMain form, ButtonBar bar)
			{
				// After 60 messages only the newest 50 remain, with message 59 at the top.
				for (int i = 0; i < 60; i++)
					Call(form, "LogMsg", "message " + i);
				ListView log = Field<ListView>(form, "listView1");
				Assert.Equal(50, log.Items.Count);
				Assert.Equal("message 59", log.Items[0].SubItems[1].Text);

				ButtonBar.Item calendar = bar.Groups[0].Items[2];
				calendar.ToolTipText = "Appointments";
				Point p = Find(bar, calendar);
				// A mouse move over the item sets the form's tooltip for the bar to that item's
				// ToolTipText.
				Call(bar, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0));
				Assert.Equal("Appointments", Field<ToolTip>(form, "toolTip1").GetToolTip(bar));
			});
		}

		[Fact]
		public void ItemTagsAndWelcomeLinksOpenThroughTheShell()
		{
			// Puts a temporary directory at the front of PATH. It holds an xdg-open script that
			// appends each argument it receives as a line in the file "opened", so links opened
			// through the shell are recorded there. The finally block restores PATH and deletes
			// the directory.
			string bin = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
			string opened = Path.Combine(bin, "opened");
			Directory.CreateDirectory(bin);
			File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh\necho \"$1\" >> " + opened + "\n");
			Process.Start("chmod", "+x " + Path.Combine(bin, "xdg-open")).WaitForExit();
			string path = Environment.GetEnvironmentVariable("PATH");
			Environment.SetEnvironmentVariable("PATH", bin + ":" + path);
			try
			{
				Example(delegate(frmMain form, ButtonBar bar)
				{
					bar.Groups[1].Selected = true;
					// Clicking the second web item opens its Tag through the shell. The
					// link-clicked handler then opens the link text the same way.
					Click(bar, Find(bar, bar.Groups[1].Items[1]), MouseButtons.Left);
					Call(form, "richTextBox1_LinkClicked", null, new LinkClickedEventArgs("http://www.vendor.example/buttonbar.net/"));
					// Waits up to 50 × 100 ms = 5 s for two lines, because each open runs the
					// script as a separate process.
					for (int i = 0; i < 50 && (!File.Exists(opened) || File.ReadAllLines(opened).Length < 2); i++)
						System.Threading.Thread.Sleep(100);
					string[] lines = File.ReadAllLines(opened);
					// Sorting makes the check independent of the order in which the two processes
					// finish writing.
					Array.Sort(lines);
					Assert.Equal(new string[] { "http://www.componentsource.com/Browse.asp?G=5&GroupCode=DEVPOW", "http://www.vendor.example/buttonbar.net/" }, lines);
				});
			}
			finally
			{
				Environment.SetEnvironmentVariable("PATH", path);
				Directory.Delete(bin, true);
			}
		}
	}
}
