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

				Assert.Same(mail, bar.SelectedGroup);
				Assert.Equal("Inbox", bar.GetFirstVisible().Text);
				Assert.Equal("Inbox", mail.SelectedItem.Text);

				web.Selected = true;
				Assert.Same(web, bar.SelectedGroup);
				Assert.False(mail.Selected);
				Assert.Equal("Site", bar.GetFirstVisible().Text);
			}
		}
	}
}
