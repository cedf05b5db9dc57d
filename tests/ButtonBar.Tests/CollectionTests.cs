/*
 * Tests the bar's group and item collections, how selection follows them, the Inherit back fill
 * and the end of the slide animation, each on a bar that is never shown. The assembly attribute
 * makes every test class in this assembly run one at a time, because other tests change
 * process-wide state such as PATH and the static message-box answering in ExampleProgramTests.
 */
using System;
using System.Drawing;
using System.Threading.Tasks;
using System.Windows.Forms;
using GallaVio.Windows.Controls;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GallaVio.Windows.Controls.Tests
{
	public class CollectionTests
	{
		[Fact]
		public void BarReportsTheGroupsAndItemsAddedThroughItsCollections()
		{
			using (ButtonBar bar = new ButtonBar())
			{
				ButtonBar.Group mail = new ButtonBar.Group("Mail");
				ButtonBar.Group web = new ButtonBar.Group("Web");
				bar.Groups.Add(mail);
				bar.Groups.Add(web);
				mail.Items.Add(new ButtonBar.Item("Inbox"));
				mail.Items.Add(new ButtonBar.Item("Outbox"));
				web.Items.AddRange(new ButtonBar.Item[] { new ButtonBar.Item("Site") });

				// No explicit selection is made. The first group added becomes the selected group,
				// and its first item becomes the selected item.
				Assert.Same(mail, bar.SelectedGroup);
				Assert.Equal("Inbox", bar.GetFirstVisible().Text);
				Assert.Equal("Inbox", mail.SelectedItem.Text);

				web.Selected = true;
				Assert.Same(web, bar.SelectedGroup);
				Assert.False(mail.Selected);
				Assert.Equal("Site", bar.GetFirstVisible().Text);
				// Setting SelectedGroup to null is ignored, and the bar keeps the group it had.
				bar.SelectedGroup = null;
				Assert.Same(web, bar.SelectedGroup);
			}
		}

		[Fact]
		public void SelectedItemStaysTheSameItemThroughInsertsAndRemovals()
		{
			// The argument 2 selects "C". Inserting X at index 0 moves C to index 3, and removing
			// A, now at index 1, moves it back to 2. SelectedItem must follow the item and not its
			// index.
			ButtonBar.Group group = new ButtonBar.Group("Mail", 2, new ButtonBar.Item[] { new ButtonBar.Item("A"), new ButtonBar.Item("B"), new ButtonBar.Item("C") });
			group.Items.Insert(0, new ButtonBar.Item("X"));
			Assert.Equal("C", group.SelectedItem.Text);
			group.Items.Remove(group.Items[1]);
			Assert.Equal("C", group.SelectedItem.Text);
		}

		[Fact]
		public void InheritFillPaintsInTheStylesSolidLook()
		{
			using (ButtonBar bar = new ButtonBar())
			using (Bitmap image = new Bitmap(100, 300))
			{
				bar.Groups.Add(new ButtonBar.Group("Mail"));
				bar.GroupBackColor = Color.Blue;
				bar.GroupBackFillStyle = FillStyle.Inherit;
				bar.DrawToBitmap(image, new Rectangle(0, 0, 100, 300));
				// Pixel (5,5) lies inside the first group header. With Inherit it must come out
				// exactly as GroupBackColor, which is what a solid fill gives.
				Assert.Equal(Color.Blue.ToArgb(), image.GetPixel(5, 5).ToArgb());
			}
		}

		[Fact]
		public void SlideOfAFewPixelsEnds()
		{
			using (ButtonBar bar = new ButtonBar())
			using (Bitmap image = new Bitmap(100, 100))
			using (Graphics g = Graphics.FromImage(image))
			{
				bar.Groups.Add(new ButtonBar.Group("Mail"));
				bar.DrawToBitmap(image, new Rectangle(0, 0, 100, 100));
				// The slide runs on a worker task so that a slide that never finishes fails the
				// test after five seconds instead of hanging the test run.
				Task slide = Task.Run(delegate
				{
					ExampleProgramTests.Call(bar, "DrawScrollAnimation", g, new Rectangle(0, 0, 50, 50), image, null, 5, 0, Rectangle.Empty, null, FillStyle.Solid, Color.Empty, Color.Empty, false);
				});
				Assert.True(slide.Wait(5000));
			}
		}
	}
}
