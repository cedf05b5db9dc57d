using System;
using System.Reflection;
using System.Windows.Forms;
using GallaVio.Examples.WinForms.ButtonBar;
using Xunit;

namespace GallaVio.Windows.Controls.Tests
{
	public class ExampleProgramTests
	{
		/// <summary>
		/// Runs the form in a message loop, as Main does, calls check once it is shown, then
		/// closes it; an exception in check fails the test.
		/// </summary>
		internal static void Run(Form form, Action check)
		{
			Exception failure = null;
			form.Shown += delegate
			{
				try { check(); }
				catch (Exception e) { failure = e; }
				finally { if (!form.IsDisposed) form.Close(); }
			};
			Application.Run(form);
			if (failure != null)
				throw new Exception(failure.Message, failure);
		}

		internal static T Field<T>(object owner, string name)
		{
			return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
		}

		[Fact]
		public void MainWindowShowsTheDesignedGroupsItemsAndVersion()
		{
			frmMain form = new frmMain();
			Run(form, delegate
			{
				ButtonBar bar = Field<ButtonBar>(form, "buttonBar1");
				Assert.Equal(2, bar.Groups.Count);
				Assert.Equal("ButtonBar Shortcuts", bar.Groups[0].Text);
				Assert.Equal(4, bar.Groups[0].Items.Count);
				Assert.Equal("Web Shortcuts", bar.Groups[1].Text);
				Assert.Equal(ButtonBarView.SmallIcons, bar.Groups[1].View);
				Assert.Equal(2, bar.Groups[1].Items.Count);
				Assert.NotNull(bar.Groups[1].BackgroundImage);
				Assert.Same(bar.Groups[0], bar.SelectedGroup);
				Assert.EndsWith(" v1.2.0", form.Text);
				Assert.False(bar.IsFullVersion);
			});
		}

		[Fact]
		public void HelpAboutShowsTheAboutBoxAndFileExitCloses()
		{
			frmMain form = new frmMain();
			string about = null;
			Run(form, delegate
			{
				Timer timer = new Timer();
				timer.Interval = 50;
				timer.Tick += delegate
				{
					foreach (Form open in Application.OpenForms)
					{
						if (open.Modal)
						{
							timer.Stop();
							about = open.Controls[0].Text;
							open.AcceptButton.PerformClick();
							return;
						}
					}
				};
				timer.Start();
				Field<MenuItem>(form, "mnuHelpAbout").PerformClick();
				Assert.Equal("buttonbar.net" + Environment.NewLine + "Version 1.2.0", about);
				Field<MenuItem>(form, "mnuFileExit").PerformClick();
				Assert.True(form.IsDisposed);
			});
		}

		[Fact]
		public void ItemPropertiesOpensOneOwnedWindowForTheItem()
		{
			frmMain form = new frmMain();
			Run(form, delegate
			{
				ButtonBar bar = Field<ButtonBar>(form, "buttonBar1");
				bar.Groups[0].Items[2].Selected = true;
				Field<MenuItem>(form, "mnuContextItemProperties").PerformClick();
				Form first = Field<Form>(form, "prop");
				Assert.Same(form, first.Owner);
				Assert.Same(bar.Groups[0].Items[2], ((PropertyGrid)first.Controls[0]).SelectedObject);
				Field<MenuItem>(form, "mnuContextItemProperties").PerformClick();
				Assert.True(first.IsDisposed);
				Assert.Single(form.OwnedForms);
			});
		}
	}
}
