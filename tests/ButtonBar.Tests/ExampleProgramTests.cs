using System;
using System.Collections.Generic;
using System.Drawing;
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

		/// <summary>
		/// Calls a non-public method of owner's type or of one of its bases.
		/// </summary>
		internal static object Call(object owner, string name, params object[] args)
		{
			for (Type type = owner.GetType(); ; type = type.BaseType)
			{
				MethodInfo method = type.GetMethod(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly);
				if (method != null)
					return method.Invoke(owner, args);
			}
		}

		/// <summary>
		/// The example form's bar, painted once so that it takes the mouse.
		/// </summary>
		internal static ButtonBar Bar(Form form)
		{
			ButtonBar bar = Field<ButtonBar>(form, "buttonBar1");
			bar.Refresh();
			return bar;
		}

		/// <summary>
		/// A point on the painted bar where HitTest finds target (a group header or an item).
		/// </summary>
		internal static Point Find(ButtonBar bar, object target)
		{
			bar.Refresh();
			for (int y = 0; y < bar.Height; y++)
				if (bar.HitTest(bar.Width / 2, y) == target)
					return new Point(bar.Width / 2, y + 4);
			throw new InvalidOperationException("Not on the bar: " + target);
		}

		/// <summary>
		/// Presses and releases a mouse button at p, as the mouse does on the painted control.
		/// </summary>
		internal static void Click(Control control, Point p, MouseButtons button)
		{
			control.Refresh();
			Call(control, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0));
			Call(control, "OnMouseDown", new MouseEventArgs(button, 1, p.X, p.Y, 0));
			Call(control, "OnMouseUp", new MouseEventArgs(button, 1, p.X, p.Y, 0));
		}

		/// <summary>
		/// Answers every message box that opens from now on, until owner closes or another answer
		/// is set, with answer; the list collects their texts.
		/// </summary>
		internal static List<string> Answer(Form owner, DialogResult answer)
		{
			reply = answer;
			if (replies == null)
			{
				replies = new List<string>();
				Timer timer = new Timer();
				timer.Interval = 50;
				timer.Tick += delegate
				{
					foreach (Form open in Application.OpenForms)
					{
						if (open.GetType().Name == "MessageBoxForm" && open.DialogResult == DialogResult.None)
						{
							replies.Add(Field<string>(open, "msgbox_text"));
							open.DialogResult = reply;
							return;
						}
					}
				};
				owner.FormClosed += delegate { timer.Dispose(); replies = null; };
				timer.Start();
			}
			return replies;
		}

		static List<string> replies;
		static DialogResult reply;

		/// <summary>
		/// The newest line of the Events tab.
		/// </summary>
		internal static string LastLog(Form form)
		{
			return Field<ListView>(form, "listView1").Items[0].SubItems[1].Text;
		}

		internal static void Menu(Form form, string name)
		{
			Field<MenuItem>(form, name).PerformClick();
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
