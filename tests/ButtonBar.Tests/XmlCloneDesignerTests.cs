/*
 * Tests the bar's Xml save and load, the cloning of groups and items, the trial limits of the
 * collections, and the design-time support: type converters, standard values, type editors and
 * designer verbs. Mail and Web build two groups through the long constructors, with values that
 * differ from the defaults. Describe flattens a group and its items into one string, so two groups
 * compare equal when every listed property matches. Context and Site supply just enough of the
 * design-time interfaces for a converter, editor or designer to run without a design surface.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using Xunit;
using Group = GallaVio.Windows.Controls.ButtonBar.Group;
using Item = GallaVio.Windows.Controls.ButtonBar.Item;

namespace GallaVio.Windows.Controls.Tests
{
	public class XmlCloneDesignerTests
	{
		/// <summary>
		/// These are the exact messages the collections throw when an item or group limit would be
		/// passed.
		/// </summary>
		const string ItemLimit = "Only 6 items can be added in the trial version, with a maximum of 4 per group.";
		const string GroupLimit = "Only 2 groups can be added in the trial version.";

		static Bitmap Picture(Color color)
		{
			// An 8×8 bitmap in the given colour with a white 4×4 square in its lower-right
			// quarter. Pixel (1,1) shows the colour, and the image is not a single plain colour.
			Bitmap image = new Bitmap(8, 8);
			using (Graphics g = Graphics.FromImage(image))
			{
				g.Clear(color);
				g.FillRectangle(Brushes.White, 4, 4, 4, 4);
			}
			return image;
		}

		static Group Mail()
		{
			return new Group("Mail", "Post", ButtonBarView.LargeIcons, 1, new Item[] {
				new Item("Inbox", -1, -1, "Unread mail"), new Item("Sent", 1, 2, Color.Green, "Sent mail") });
		}

		static Group Web()
		{
			// Web uses the longest constructors, so its colours, fill style, background image and
			// flags all differ from those of a plain group.
			return new Group("Web", "Links", ButtonBarView.SmallIcons, Color.Navy, Color.White, FillStyle.Vertical, Picture(Color.Blue), false, "web", true, 0, null, new Item[] {
				new Item("News", 0, 3), new Item("Site", 1, 0, Color.Green, "Open site", true, false, "http://example.org", false) });
		}

		static string Describe(Group g)
		{
			// The selected item is compared by its index, which is -1 when there is none. The
			// background image is compared only by its size.
			string s = string.Join("|", g.Text, g.ToolTipText, g.View, g.BackColor.ToArgb(), g.BackColorTo.ToArgb(), g.BackFillStyle, g.Enabled, g.Visible, g.Tag, g.Items.IndexOf(g.SelectedItem), g.BackgroundImage == null ? "" : g.BackgroundImage.Size.ToString());
			foreach (Item i in g.Items)
				s += Environment.NewLine + Describe(i);
			return s;
		}

		static string Describe(Item i)
		{
			return string.Join("|", i.Text, i.ToolTipText, i.LargeImageIndex, i.SmallImageIndex, i.ForeColor.ToArgb(), i.Bold, i.Enabled, i.Visible, i.Tag);
		}

		static Exception Refused(Action action)
		{
			// Passes when the action throws any exception, and returns the exception so its
			// message can be checked.
			return Assert.ThrowsAny<Exception>(() => action());
		}

		[Fact]
		public void XmlSetReadsBackTheGroupsItemsAndSelectionXmlGetWroteWithTheFirstGroupDisabled()
		{
			using (ButtonBar bar = new ButtonBar())
			using (ButtonBar loaded = new ButtonBar())
			{
				bar.Groups.AddRange(new Group[] { Mail(), Web() });
				// Web is selected and Mail, the first group, is disabled. The loaded copy must
				// select Web again and keep Mail's disabled state.
				bar.GroupSelected = 1;
				bar.Groups[0].Enabled = false;
				bar.Groups[0].Items[0].Enabled = false;
				bar.Groups[0].BackgroundImage = Picture(Color.Green);
				// loaded starts with a group of its own, which reading the file must replace.
				loaded.Groups.Add(new Group("Old"));
				XmlDocument file = new XmlDocument();
				file.LoadXml(bar.Xml.OuterXml);
				foreach (XmlNode image in file.SelectNodes("//backgroundImage"))
					Assert.Equal(0, image.InnerText.Length % 4);
				loaded.Xml = file;

				Assert.Equal(2, loaded.Groups.Count);
				Assert.Equal(Describe(bar.Groups[0]), Describe(loaded.Groups[0]));
				Assert.Equal(Describe(bar.Groups[1]), Describe(loaded.Groups[1]));
				Assert.Same(loaded.Groups[1], loaded.SelectedGroup);
				Color pixel = ((Bitmap)loaded.Groups[1].BackgroundImage).GetPixel(1, 1);
				// Pixel (1,1) of the reloaded Web image must still be mainly blue.
				Assert.True(pixel.B > 200 && pixel.R < 60 && pixel.G < 60, pixel.ToString());
				// An item in the bar's item colour goes on following it.
				loaded.ItemForeColor = Color.Red;
				Assert.Equal(Color.Red, loaded.Groups[1].Items[0].ForeColor);
			}
		}

		[Fact]
		public void XmlSetReadsAFileTheUserEditedWithComments()
		{
			using (ButtonBar bar = new ButtonBar())
			{
				bar.Groups.AddRange(new Group[] { Mail(), Web() });
				XmlDocument file = new XmlDocument();
				// Inserts XML comments before each group and before the Inbox item, and changes
				// that item's text to Post. The reader must skip comment nodes while still reading
				// every attribute of the edited item.
				file.LoadXml(bar.Xml.OuterXml.Replace("<group", "<!-- edited --><group").Replace("<item text=\"Inbox\"", "<!-- here --><item text=\"Post\""));
				bar.Xml = file;
				Assert.Equal(2, bar.Groups.Count);
				Assert.Equal("Post", bar.Groups[0].Items[0].Text);
				Assert.Equal("Unread mail", bar.Groups[0].Items[0].ToolTipText);

				// Base64 as other tools write it, without padding to a whole group of four.
				System.IO.MemoryStream gif = new System.IO.MemoryStream();
				Picture(Color.Blue).Save(gif, System.Drawing.Imaging.ImageFormat.Gif);
				file.SelectSingleNode("//backgroundImage").InnerText = Convert.ToBase64String(gif.ToArray()).TrimEnd('=');
				bar.Xml = file;
				Assert.Equal(new Size(8, 8), bar.Groups[1].BackgroundImage.Size);

				// A file saved from an empty bar empties the bar.
				bar.GroupSelected = 1;
				using (ButtonBar empty = new ButtonBar())
					bar.Xml = empty.Xml;
				Assert.Empty(bar.Groups);
			}
		}

		[Fact]
		public void XmlSetRefusesAMissingOrOldVersionBeforeAnyGroupIsRemoved()
		{
			using (ButtonBar bar = new ButtonBar())
			{
				bar.Groups.Add(Mail());
				XmlDocument file = new XmlDocument();
				file.LoadXml("<gallaviobuttonbar version=\"0.9.0\"><group text=\"New\" /></gallaviobuttonbar>");
				// A version below 1.0.0 is refused with a message naming it, and a missing version
				// attribute raises an ArgumentException.
				Assert.Equal("Unexpected Xml version attribute \"0.9.0\" - expecting at least \"1.0.0\"", Refused(() => bar.Xml = file).Message);
				file.DocumentElement.RemoveAttribute("version");
				Assert.IsAssignableFrom<ArgumentException>(Refused(() => bar.Xml = file));
				file.DocumentElement.SetAttribute("version", "99.0.0");
				// Group.Xml also refuses a version above the highest one it supports. None of the
				// refusals removes anything: the one group and its two items remain.
				Assert.StartsWith("Unexpected Xml version attribute \"99.0.0\" - expecting at most", Refused(() => bar.Groups[0].Xml = file).Message);
				Assert.Equal(1, bar.Groups.Count);
				Assert.Equal(2, bar.Groups[0].Items.Count);
			}
		}

		[Fact]
		public void ClonesAreIndependentCopies()
		{
			Group web = Web();
			web.Items[0].Enabled = false;
			// The clone must describe the same as the original while holding its own items.
			// Renaming a copied item and disposing the copy after giving it a new image leave the
			// original's item text and blue image unchanged.
			Group copy = web.Clone();
			Assert.Equal(Describe(web), Describe(copy));
			Assert.NotSame(web.Items[0], copy.Items[0]);
			copy.Items[0].Text = "Changed";
			copy.BackgroundImage = Picture(Color.Red);
			((IDisposable)copy).Dispose();
			Assert.Equal("News", web.Items[0].Text);
			Assert.Equal(Color.Blue.ToArgb(), ((Bitmap)web.BackgroundImage).GetPixel(1, 1).ToArgb());
			// Item clones are independent of the original in the same way.
			Item item = web.Items[1].Clone();
			item.Text = "Other";
			Assert.Equal("Site", web.Items[1].Text);
		}

		[Fact]
		public void CollectionsKeepTheTrialLimits()
		{
			using (ButtonBar bar = new ButtonBar())
			{
				// A fills the four-per-group limit. Once B gets two items, the bar also reaches
				// the six-item total, so both Add and Insert are refused.
				Group a = new Group("A", 0, new Item[] { new Item("1"), new Item("2"), new Item("3"), new Item("4") });
				Group b = new Group("B");
				bar.Groups.AddRange(new Group[] { a, b });
				Assert.Equal(GroupLimit, Refused(() => bar.Groups.Add(new Group("C"))).Message);
				Assert.Equal(GroupLimit, Refused(() => bar.Groups.Insert(0, new Group("C"))).Message);
				Assert.Equal(ItemLimit, Refused(() => a.Items.Add(new Item("5"))).Message);
				// The group constructor applies the per-group limit too: five items in one group
				// are refused.
				Assert.Equal(ItemLimit, Refused(() => new Group("D", 0, new Item[] { new Item("1"), new Item("2"), new Item("3"), new Item("4"), new Item("5") })).Message);
				Item six = new Item("6");
				b.Items.AddRange(new Item[] { new Item("5"), six });
				Assert.Equal(ItemLimit, Refused(() => b.Items.Add(new Item("7"))).Message);
				Assert.Equal(ItemLimit, Refused(() => b.Items.Insert(0, new Item("7"))).Message);

				Assert.True(b.Items.Contains(six));
				b.Items.Remove(six);
				Assert.False(b.Items.Contains(six));
				Assert.Equal(-1, b.Items.IndexOf(six));
				// After removal, six is appended after "5", so its index is 1.
				b.Items.Add(six);
				Assert.Equal(1, b.Items.IndexOf(six));
				// Clearing A frees four places, so "7" fits in B.
				a.Items.Clear();
				b.Items.Add(new Item("7"));
				bar.Groups.Remove(b);
				Assert.False(bar.Groups.Contains(b));
				Group c = new Group("C");
				bar.Groups.Add(c);
				// With B removed, C takes index 1 after A.
				Assert.Equal(1, bar.Groups.IndexOf(c));
				bar.Groups.Clear();
				bar.Groups.AddRange(new Group[] { a, b });
				// After the Clear, A and B fill the two-group limit again. AddRange is refused
				// even for a single extra group.
				Assert.Equal(GroupLimit, Refused(() => bar.Groups.AddRange(new Group[] { new Group("C") })).Message);
			}
		}

		static object Recreate(object value)
		{
			// Mimics designer serialization. It asks the type converter for a complete
			// InstanceDescriptor, recreates any Item array arguments the same way, then invokes
			// the described constructor with the resulting arguments.
			InstanceDescriptor descriptor = (InstanceDescriptor)TypeDescriptor.GetConverter(value).ConvertTo(value, typeof(InstanceDescriptor));
			Assert.True(descriptor.IsComplete);
			object[] args = new ArrayList(descriptor.Arguments).ToArray();
			for (int i = 0; i < args.Length; i++)
				if (args[i] is Item[])
					args[i] = Array.ConvertAll((Item[])args[i], item => (Item)Recreate(item));
			return ((ConstructorInfo)descriptor.MemberInfo).Invoke(args);
		}

		[Fact]
		public void ConvertersGiveDescriptorsThatRecreateEqualGroupsAndItems()
		{
			using (ButtonBar bar = new ButtonBar())
			using (ButtonBar designed = new ButtonBar())
			{
				bar.Groups.AddRange(new Group[] { Mail(), Web() });
				// Gold and Vertical on Mail make its descriptor carry the colour and fill
				// arguments as well.
				bar.Groups[0].BackColorTo = Color.Gold;
				bar.Groups[0].BackFillStyle = FillStyle.Vertical;
				designed.Groups.AddRange(new Group[] { (Group)Recreate(bar.Groups[0]), (Group)Recreate(bar.Groups[1]) });
				Assert.Equal(Describe(bar.Groups[0]), Describe(designed.Groups[0]));
				Assert.Equal(Describe(bar.Groups[1]), Describe(designed.Groups[1]));
				Assert.Equal(Describe(new Item("Plain", 0, 1, "Tip")), Describe((Item)Recreate(new Item("Plain", 0, 1, "Tip"))));
				Assert.Equal(Describe(new Group("Empty", "Tip", ButtonBarView.SmallIcons)), Describe((Group)Recreate(new Group("Empty", "Tip", ButtonBarView.SmallIcons))));
				Assert.Equal(Describe(Mail()), Describe((Group)Recreate(Mail())));
				// ConvertToString gives "Group: {text}" for a group and "(n Items)" for an item
				// collection.
				Assert.Equal("Group: {Mail}", TypeDescriptor.GetConverter(bar.Groups[0]).ConvertToString(bar.Groups[0]));
				Assert.Equal("(2 Items)", TypeDescriptor.GetConverter(bar.Groups[0].Items).ConvertToString(bar.Groups[0].Items));
			}
		}

		class Context : ITypeDescriptorContext
		{
			/// <summary>
			/// Gives a converter or editor the instance and the named property. There is no
			/// container and no services, and changes are always allowed.
			/// </summary>
			public Context(object instance, string property)
			{
				Instance = instance;
				PropertyDescriptor = TypeDescriptor.GetProperties(instance)[property];
			}
			public object Instance { get; private set; }
			public PropertyDescriptor PropertyDescriptor { get; private set; }
			public IContainer Container { get { return null; } }
			public object GetService(Type serviceType) { return null; }
			public bool OnComponentChanging() { return true; }
			public void OnComponentChanged() { }
		}

		static Color Paint(object owner, string property, object value)
		{
			// Fetches the property's UITypeEditor, has it paint value into a 40×20 bitmap, and
			// returns pixel (1,1), which lies inside the painted area.
			Context context = new Context(owner, property);
			UITypeEditor editor = (UITypeEditor)context.PropertyDescriptor.GetEditor(typeof(UITypeEditor));
			using (Bitmap canvas = new Bitmap(40, 20))
			using (Graphics g = Graphics.FromImage(canvas))
			{
				Assert.True(editor.GetPaintValueSupported(context));
				editor.PaintValue(new PaintValueEventArgs(context, value, g, new Rectangle(0, 0, 40, 20)));
				return canvas.GetPixel(1, 1);
			}
		}

		static string Offered(object owner, string property)
		{
			// Lists the property's standard values as converter strings joined by spaces. A
			// repeated value, or one shown as a number instead of its name, would therefore show
			// up in the compared text.
			Context context = new Context(owner, property);
			TypeConverter converter = context.PropertyDescriptor.Converter;
			ArrayList names = new ArrayList();
			foreach (object value in converter.GetStandardValues(context))
				names.Add(converter.ConvertToString(context, value));
			return string.Join(" ", names.ToArray());
		}

		[Fact]
		public void PropertyGridOffersEachStyleViewAndFillStyleOnceByItsName()
		{
			using (ButtonBar bar = new ButtonBar())
			{
				bar.Groups.Add(Mail());
				Assert.Equal("OutlookXP Outlook VisualStudio OfficeXP Office", Offered(bar, "Style"));
				Assert.Equal("LargeIcons SmallIcons", Offered(bar.Groups[0], "View"));
				Assert.Equal("Horizontal Vertical ForwardDiagonal BackwardDiagonal Solid HorizontalCenter VerticalCenter Inherit", Offered(bar, "BackFillStyle"));
			}
		}

		[Fact]
		public void TypeEditorsAndImageConverterAnswerThePropertyGrid()
		{
			using (ButtonBar bar = new ButtonBar())
			{
				bar.LargeImageList = new ImageList();
				bar.LargeImageList.Images.Add(Picture(Color.Red));
				bar.Groups.Add(Mail());
				Group mail = bar.Groups[0];
				mail.BackColor = Color.Gold;
				mail.BackColorTo = Color.Gold;
				// Image index 0 must paint the red picture, and a Solid fill must paint the
				// group's Gold. The Style editor only has to paint without throwing.
				Assert.Equal(Color.Red.ToArgb(), Paint(mail.Items[0], "LargeImageIndex", 0).ToArgb());
				Assert.Equal(Color.Gold.ToArgb(), Paint(mail, "BackFillStyle", FillStyle.Solid).ToArgb());
				Paint(bar, "Style", ButtonBarStyle.Office);
				Context sound = new Context(bar, "GroupClickSound");
				UITypeEditor editor = (UITypeEditor)sound.PropertyDescriptor.GetEditor(typeof(UITypeEditor));
				Assert.Equal(UITypeEditorEditStyle.Modal, editor.GetEditStyle(sound));
				// With no service provider, the modal sound editor returns the value it was given
				// unchanged.
				Assert.Equal("click.wav", editor.EditValue(sound, null, "click.wav"));
				Context index = new Context(mail.Items[0], "LargeImageIndex");
				// The image index offers every index of the image list, here only 0, followed by
				// -1.
				Assert.Equal(new object[] { 0, -1 }, new ArrayList(index.PropertyDescriptor.Converter.GetStandardValues(index)).ToArray());
			}
		}

		class Site : ISite
		{
			/// <summary>
			/// A site in design mode with a fixed name and no services, so the bar's designer can
			/// be created and initialized outside a design surface.
			/// </summary>
			public Site(IComponent component) { Component = component; }
			public IComponent Component { get; private set; }
			public IContainer Container { get { return null; } }
			public bool DesignMode { get { return true; } }
			public string Name { get { return "buttonBar1"; } set { } }
			public object GetService(Type serviceType) { return null; }
		}

		[Fact]
		public void DesignerVerbsAddGroupsAndItemsWithinTheTrialLimits()
		{
			using (ButtonBar bar = new ButtonBar())
			{
				bar.Site = new Site(bar);
				bar.Groups.Add(new Group("A"));
				IDesigner designer = TypeDescriptor.CreateDesigner(bar, typeof(IDesigner));
				designer.Initialize(bar);
				Assert.Equal(new[] { "Add Group", "Add Item" }, new[] { designer.Verbs[0].Text, designer.Verbs[1].Text });
				// Add Item adds one item to the existing group, and Add Group adds a second group.
				designer.Verbs[1].Invoke();
				designer.Verbs[0].Invoke();
				Assert.Equal(2, bar.Groups.Count);
				Assert.Equal(1, bar.Groups[0].Items.Count);
				bar.Groups[1].Items.AddRange(new Item[] { new Item("1"), new Item("2"), new Item("3"), new Item("4") });
				// Now there are two groups and six items, with four in the second group. Both
				// limits are reached, so a newly initialized designer offers no verbs.
				bar.Groups[0].Items.Add(new Item("5"));
				IDesigner full = TypeDescriptor.CreateDesigner(bar, typeof(IDesigner));
				full.Initialize(bar);
				Assert.Equal(0, full.Verbs.Count);
			}
		}
	}
}
