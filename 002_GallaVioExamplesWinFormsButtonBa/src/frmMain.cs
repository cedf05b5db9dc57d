/*
 * Runs a demo window around one ButtonBar control. The window has tabs for a welcome text, a
 * property grid bound to the bar, and an event log. Menus, the toolbar and two context menus read
 * and change the bar's groups, items, style and colours. Every bar event is written through LogMsg
 * into listView1, which keeps the newest 50 rows. A right-button mouse-up on a group or item
 * stores it in mouseGroup or mouseItem, and the context-menu handlers act on that stored object.
 * Drags start from the bar's drag-start events, and GroupDragDrop inserts clones of dropped groups
 * or items, or builds new items from dropped files.
 */
using GallaVio.Examples.VB.WinForms.ButtonBar;
using GallaVio.Windows.Controls;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;

namespace GallaVio.Examples.WinForms.ButtonBar
{
	/// <summary>
	/// Demo program for ButtonBar .NET
	/// </summary>
	public class frmMain : System.Windows.Forms.Form
	{
		/// <summary>
		/// These drag format names are the full type names of the nested Group and Item classes,
		/// with '+' marking nesting. DoDragDrop is passed the Group or Item object itself, and the
		/// data object stores it under its type's full name, so GetDataPresent with these strings
		/// finds it.
		/// </summary>
		private const string dragGroupType = "GallaVio.Windows.Controls.ButtonBar+Group";
		private const string dragItemType = "GallaVio.Windows.Controls.ButtonBar+Item";
		/// <summary>
		/// File drags deliver their full paths under this format (DataFormats.FileDrop) as a
		/// string[]; the handlers read only the first entry.
		/// </summary>
		private const string dragFileNameType = "FileDrop";
		/// <summary>
		/// These are bits of DragEventArgs.KeyState: 4 is set while Shift is held and 8 while Ctrl
		/// is held. The drag handlers test them to switch between Move and Copy.
		/// </summary>
		private const int dragKeyShift = 4;
		private const int dragKeyCtl = 8;

		private System.Windows.Forms.ToolBar toolBar1;

		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuFileExit;
		private System.Windows.Forms.MenuItem mnuHelp;
		private System.Windows.Forms.MenuItem mnuHelpAbout;

		private GallaVio.Windows.Controls.ButtonBar buttonBar1;
		private System.Windows.Forms.Splitter splitter1;

		private System.Windows.Forms.ImageList imageList2;
		private System.Windows.Forms.ContextMenu mnuContextGroups;
		private System.Windows.Forms.ContextMenu mnuContextItems;
		private System.Windows.Forms.MenuItem mnuContextRenameItem;
		private System.Windows.Forms.MenuItem mnuContextGroupEnabled;

		/// <summary>
		/// Owns the two image lists and the tooltip created against it, and disposes them when the
		/// form is disposed.
		/// </summary>
		private System.ComponentModel.IContainer components;

		#region Class Data Members

		private System.Windows.Forms.MenuItem mnuContextGroupsSep1;
		private System.Windows.Forms.MenuItem mnuContextGroupRename;
		private System.Windows.Forms.MenuItem mnuContextGroupLarge;
		private System.Windows.Forms.MenuItem mnuContextGroupSmall;
		private System.Windows.Forms.MenuItem mnuContextItemEnabled;
		private System.Windows.Forms.ContextMenu mnuContextToolbarNew;
		private System.Windows.Forms.MenuItem mnuContextToolbarNewGroup;
		private System.Windows.Forms.MenuItem mnuContextToolbarNewItem;
		private System.Windows.Forms.ToolBarButton toolBarNew;
		private System.Windows.Forms.ContextMenu mnuContextToolbarClear;
		private System.Windows.Forms.MenuItem mnuContextToolbarClearGroup;
		private System.Windows.Forms.MenuItem mnuContextToolbarClearItem;
		private System.Windows.Forms.ContextMenu mnuContextToolbarXml;
		private System.Windows.Forms.MenuItem mnuContextToolbarXmlGet;
		private System.Windows.Forms.MenuItem mnuContextToolbarXmlSet;
		private System.Windows.Forms.ToolBarButton toolBarClear;
		private System.Windows.Forms.ToolBarButton toolBarXml;
		private System.Windows.Forms.ToolBarButton toolBarProperties;

		/// <summary>
		/// Holds the one item-properties window at a time. mnuContextItemProperties_Click closes
		/// any existing window before it opens a new one.
		/// </summary>
		private frmItemProperties prop = null;
		#endregion

		private System.Windows.Forms.MenuItem mnuContextItemSep1;
		private System.Windows.Forms.MenuItem mnuContextItemProperties;
		private System.Windows.Forms.MenuItem mnuContextItemDelete;
		private System.Windows.Forms.MenuItem mnuContextGroupDelete;

		private System.Windows.Forms.MenuItem mnuTools;
		private System.Windows.Forms.MenuItem mnuToolsGet;
		private System.Windows.Forms.MenuItem mnuToolsGetFirstVisibleItem;
		private System.Windows.Forms.MenuItem mnuToolsGetSelectedGroup;
		private System.Windows.Forms.MenuItem mnuToolsGetSelectedItem;
		private System.Windows.Forms.MenuItem mnuToolsSep1;
		private System.Windows.Forms.MenuItem mnuToolsShowSingleGroup;
		private System.Windows.Forms.MenuItem mnuToolsItemsStayDown;
		private System.Windows.Forms.MenuItem mnuToolsItemsMove;
		private System.Windows.Forms.MenuItem mnuToolsStyle;
		private System.Windows.Forms.MenuItem mnuToolsStyleOutlookXP;
		private System.Windows.Forms.MenuItem mnuToolsStyleOutlook;
		private System.Windows.Forms.MenuItem mnuToolsSep2;
		private System.Windows.Forms.MenuItem mnuToolsView;
		private System.Windows.Forms.MenuItem mnuToolsViewLargeIcons;
		private System.Windows.Forms.MenuItem mnuToolsViewSmallIcons;

		/// <summary>
		/// Holds the group last released with the right mouse button. Any other button clears it,
		/// and so does deleting the group. The group context-menu handlers do nothing while it is
		/// null.
		/// </summary>
		private GallaVio.Windows.Controls.ButtonBar.Group mouseGroup = null;
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.Windows.Forms.MenuItem mnuToolsStyleVisualStudio;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPageWelcome;
		private System.Windows.Forms.TabPage tabPageProperties;
		private System.Windows.Forms.TabPage tabPageEvents;
		private System.Windows.Forms.ListView listView1;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.RichTextBox richTextBox1;
		private System.Windows.Forms.PropertyGrid propertyGrid1;
		private System.Windows.Forms.PictureBox picProperties;
		private System.Windows.Forms.MenuItem mnuToolsItemsRaise;
		private System.Windows.Forms.MenuItem mnuToolsStyleOfficeXP;
		private System.Windows.Forms.MenuItem mnuToolsStyleOffice;
		private System.Windows.Forms.Button btnFlashSelectedGroup;
		private System.Windows.Forms.ComboBox cmbColors;
		private System.Windows.Forms.TreeView treeView1;
		private System.Windows.Forms.MenuItem mnuToolsSep3;
		private System.Windows.Forms.MenuItem mnuToolsContainer;
		private System.Windows.Forms.MenuItem mnuToolsThemes;

		/// <summary>
		/// Holds the item last released with the right mouse button, and is cleared the same way as
		/// mouseGroup. The item menu handlers need it, but Properties falls back to the selected
		/// item.
		/// </summary>
		private GallaVio.Windows.Controls.ButtonBar.Item mouseItem = null;

		public frmMain()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only a managed dispose releases the component container. A finalizer pass goes
			// straight to the base class.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmMain));
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.toolBarNew = new System.Windows.Forms.ToolBarButton();
			this.mnuContextToolbarNew = new System.Windows.Forms.ContextMenu();
			this.mnuContextToolbarNewGroup = new System.Windows.Forms.MenuItem();
			this.mnuContextToolbarNewItem = new System.Windows.Forms.MenuItem();
			this.toolBarClear = new System.Windows.Forms.ToolBarButton();
			this.mnuContextToolbarClear = new System.Windows.Forms.ContextMenu();
			this.mnuContextToolbarClearGroup = new System.Windows.Forms.MenuItem();
			this.mnuContextToolbarClearItem = new System.Windows.Forms.MenuItem();
			this.toolBarXml = new System.Windows.Forms.ToolBarButton();
			this.mnuContextToolbarXml = new System.Windows.Forms.ContextMenu();
			this.mnuContextToolbarXmlGet = new System.Windows.Forms.MenuItem();
			this.mnuContextToolbarXmlSet = new System.Windows.Forms.MenuItem();
			this.toolBarProperties = new System.Windows.Forms.ToolBarButton();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuFileExit = new System.Windows.Forms.MenuItem();
			this.mnuTools = new System.Windows.Forms.MenuItem();
			this.mnuToolsGet = new System.Windows.Forms.MenuItem();
			this.mnuToolsGetSelectedGroup = new System.Windows.Forms.MenuItem();
			this.mnuToolsGetSelectedItem = new System.Windows.Forms.MenuItem();
			this.mnuToolsGetFirstVisibleItem = new System.Windows.Forms.MenuItem();
			this.mnuToolsSep1 = new System.Windows.Forms.MenuItem();
			this.mnuToolsStyle = new System.Windows.Forms.MenuItem();
			this.mnuToolsStyleOutlookXP = new System.Windows.Forms.MenuItem();
			this.mnuToolsStyleOutlook = new System.Windows.Forms.MenuItem();
			this.mnuToolsStyleVisualStudio = new System.Windows.Forms.MenuItem();
			this.mnuToolsStyleOfficeXP = new System.Windows.Forms.MenuItem();
			this.mnuToolsStyleOffice = new System.Windows.Forms.MenuItem();
			this.mnuToolsView = new System.Windows.Forms.MenuItem();
			this.mnuToolsViewLargeIcons = new System.Windows.Forms.MenuItem();
			this.mnuToolsViewSmallIcons = new System.Windows.Forms.MenuItem();
			this.mnuToolsSep2 = new System.Windows.Forms.MenuItem();
			this.mnuToolsShowSingleGroup = new System.Windows.Forms.MenuItem();
			this.mnuToolsItemsStayDown = new System.Windows.Forms.MenuItem();
			this.mnuToolsItemsMove = new System.Windows.Forms.MenuItem();
			this.mnuToolsItemsRaise = new System.Windows.Forms.MenuItem();
			this.mnuToolsSep3 = new System.Windows.Forms.MenuItem();
			this.mnuToolsContainer = new System.Windows.Forms.MenuItem();
			this.mnuToolsThemes = new System.Windows.Forms.MenuItem();
			this.mnuHelp = new System.Windows.Forms.MenuItem();
			this.mnuHelpAbout = new System.Windows.Forms.MenuItem();
			this.buttonBar1 = new GallaVio.Windows.Controls.ButtonBar();
			this.mnuContextGroups = new System.Windows.Forms.ContextMenu();
			this.mnuContextGroupRename = new System.Windows.Forms.MenuItem();
			this.mnuContextGroupEnabled = new System.Windows.Forms.MenuItem();
			this.mnuContextGroupDelete = new System.Windows.Forms.MenuItem();
			this.mnuContextGroupsSep1 = new System.Windows.Forms.MenuItem();
			this.mnuContextGroupLarge = new System.Windows.Forms.MenuItem();
			this.mnuContextGroupSmall = new System.Windows.Forms.MenuItem();
			this.mnuContextItems = new System.Windows.Forms.ContextMenu();
			this.mnuContextRenameItem = new System.Windows.Forms.MenuItem();
			this.mnuContextItemEnabled = new System.Windows.Forms.MenuItem();
			this.mnuContextItemDelete = new System.Windows.Forms.MenuItem();
			this.mnuContextItemSep1 = new System.Windows.Forms.MenuItem();
			this.mnuContextItemProperties = new System.Windows.Forms.MenuItem();
			this.imageList2 = new System.Windows.Forms.ImageList(this.components);
			this.treeView1 = new System.Windows.Forms.TreeView();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.tabPageProperties = new System.Windows.Forms.TabPage();
			this.cmbColors = new System.Windows.Forms.ComboBox();
			this.btnFlashSelectedGroup = new System.Windows.Forms.Button();
			this.picProperties = new System.Windows.Forms.PictureBox();
			this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
			this.tabPageEvents = new System.Windows.Forms.TabPage();
			this.listView1 = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPageWelcome = new System.Windows.Forms.TabPage();
			this.richTextBox1 = new System.Windows.Forms.RichTextBox();
			this.tabPageProperties.SuspendLayout();
			this.tabPageEvents.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabPageWelcome.SuspendLayout();
			this.SuspendLayout();
			// 
			// toolBar1
			// 
			this.toolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarNew,
																						this.toolBarClear,
																						this.toolBarXml,
																						this.toolBarProperties});
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.ImageList = this.imageList1;
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(692, 25);
			this.toolBar1.TabIndex = 0;
			this.toolBar1.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// toolBarNew
			// 
			this.toolBarNew.DropDownMenu = this.mnuContextToolbarNew;
			this.toolBarNew.ImageIndex = 6;
			this.toolBarNew.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton;
			this.toolBarNew.Text = "New";
			this.toolBarNew.ToolTipText = "Add Groups or Items";
			// 
			// mnuContextToolbarNew
			// 
			this.mnuContextToolbarNew.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								  this.mnuContextToolbarNewGroup,
																								  this.mnuContextToolbarNewItem});
			// 
			// mnuContextToolbarNewGroup
			// 
			this.mnuContextToolbarNewGroup.Index = 0;
			this.mnuContextToolbarNewGroup.Text = "&Group";
			this.mnuContextToolbarNewGroup.Click += new System.EventHandler(this.mnuContextToolbarNewGroup_Click);
			// 
			// mnuContextToolbarNewItem
			// 
			this.mnuContextToolbarNewItem.Index = 1;
			this.mnuContextToolbarNewItem.Text = "&Item";
			this.mnuContextToolbarNewItem.Click += new System.EventHandler(this.mnuContextToolbarNewItem_Click);
			// 
			// toolBarClear
			// 
			this.toolBarClear.DropDownMenu = this.mnuContextToolbarClear;
			this.toolBarClear.ImageIndex = 7;
			this.toolBarClear.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton;
			this.toolBarClear.Text = "Clear";
			this.toolBarClear.ToolTipText = "Clears Groups or Items";
			// 
			// mnuContextToolbarClear
			// 
			this.mnuContextToolbarClear.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																									this.mnuContextToolbarClearGroup,
																									this.mnuContextToolbarClearItem});
			// 
			// mnuContextToolbarClearGroup
			// 
			this.mnuContextToolbarClearGroup.Index = 0;
			this.mnuContextToolbarClearGroup.Text = "&Groups";
			this.mnuContextToolbarClearGroup.Click += new System.EventHandler(this.mnuContextToolbarClearGroup_Click);
			// 
			// mnuContextToolbarClearItem
			// 
			this.mnuContextToolbarClearItem.Index = 1;
			this.mnuContextToolbarClearItem.Text = "&Items";
			this.mnuContextToolbarClearItem.Click += new System.EventHandler(this.mnuContextToolbarClearItem_Click);
			// 
			// toolBarXml
			// 
			this.toolBarXml.DropDownMenu = this.mnuContextToolbarXml;
			this.toolBarXml.ImageIndex = 8;
			this.toolBarXml.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton;
			this.toolBarXml.Text = "Xml";
			this.toolBarXml.ToolTipText = "Gets or sets Xml serializarion of the control contents";
			// 
			// mnuContextToolbarXml
			// 
			this.mnuContextToolbarXml.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																								  this.mnuContextToolbarXmlGet,
																								  this.mnuContextToolbarXmlSet});
			// 
			// mnuContextToolbarXmlGet
			// 
			this.mnuContextToolbarXmlGet.Index = 0;
			this.mnuContextToolbarXmlGet.Text = "&Get...";
			this.mnuContextToolbarXmlGet.Click += new System.EventHandler(this.mnuContextToolbarXmlGet_Click);
			// 
			// mnuContextToolbarXmlSet
			// 
			this.mnuContextToolbarXmlSet.Index = 1;
			this.mnuContextToolbarXmlSet.Text = "&Set";
			this.mnuContextToolbarXmlSet.Click += new System.EventHandler(this.mnuContextToolbarXmlSet_Click);
			// 
			// toolBarProperties
			// 
			this.toolBarProperties.ImageIndex = 9;
			this.toolBarProperties.Text = "Properties";
			this.toolBarProperties.ToolTipText = "Show Properties for the selected item";
			// 
			// imageList1
			// 
			this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Magenta;
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuFile,
																					  this.mnuTools,
																					  this.mnuHelp});
			// 
			// mnuFile
			// 
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuFileExit});
			this.mnuFile.Text = "&File";
			// 
			// mnuFileExit
			// 
			this.mnuFileExit.Index = 0;
			this.mnuFileExit.Text = "E&xit";
			this.mnuFileExit.Click += new System.EventHandler(this.mnuFileExit_Click);
			// 
			// mnuTools
			// 
			this.mnuTools.Index = 1;
			this.mnuTools.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.mnuToolsGet,
																					 this.mnuToolsSep1,
																					 this.mnuToolsStyle,
																					 this.mnuToolsView,
																					 this.mnuToolsSep2,
																					 this.mnuToolsShowSingleGroup,
																					 this.mnuToolsItemsStayDown,
																					 this.mnuToolsItemsMove,
																					 this.mnuToolsItemsRaise,
																					 this.mnuToolsSep3,
																					 this.mnuToolsContainer,
																					 this.mnuToolsThemes});
			this.mnuTools.Text = "&Tools";
			// 
			// mnuToolsGet
			// 
			this.mnuToolsGet.Index = 0;
			this.mnuToolsGet.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						this.mnuToolsGetSelectedGroup,
																						this.mnuToolsGetSelectedItem,
																						this.mnuToolsGetFirstVisibleItem});
			this.mnuToolsGet.Text = "&Get";
			// 
			// mnuToolsGetSelectedGroup
			// 
			this.mnuToolsGetSelectedGroup.Index = 0;
			this.mnuToolsGetSelectedGroup.Text = "&Selected Group...";
			this.mnuToolsGetSelectedGroup.Click += new System.EventHandler(this.mnuToolsGetSelectedGroup_Click);
			// 
			// mnuToolsGetSelectedItem
			// 
			this.mnuToolsGetSelectedItem.Index = 1;
			this.mnuToolsGetSelectedItem.Text = "Selected &Item...";
			this.mnuToolsGetSelectedItem.Click += new System.EventHandler(this.mnuToolsGetSelectedItem_Click);
			// 
			// mnuToolsGetFirstVisibleItem
			// 
			this.mnuToolsGetFirstVisibleItem.Index = 2;
			this.mnuToolsGetFirstVisibleItem.Text = "&First Visible Item...";
			this.mnuToolsGetFirstVisibleItem.Click += new System.EventHandler(this.mnuToolsGetFirstVisibleItem_Click);
			// 
			// mnuToolsSep1
			// 
			this.mnuToolsSep1.Index = 1;
			this.mnuToolsSep1.Text = "-";
			// 
			// mnuToolsStyle
			// 
			this.mnuToolsStyle.Index = 2;
			this.mnuToolsStyle.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						  this.mnuToolsStyleOutlookXP,
																						  this.mnuToolsStyleOutlook,
																						  this.mnuToolsStyleVisualStudio,
																						  this.mnuToolsStyleOfficeXP,
																						  this.mnuToolsStyleOffice});
			this.mnuToolsStyle.Text = "&Style";
			this.mnuToolsStyle.Popup += new System.EventHandler(this.mnuToolsStyle_Popup);
			// 
			// mnuToolsStyleOutlookXP
			// 
			this.mnuToolsStyleOutlookXP.Checked = true;
			this.mnuToolsStyleOutlookXP.Index = 0;
			this.mnuToolsStyleOutlookXP.RadioCheck = true;
			this.mnuToolsStyleOutlookXP.Text = "Outlook &XP";
			this.mnuToolsStyleOutlookXP.Click += new System.EventHandler(this.mnuToolsStyleOutlookXP_Click);
			// 
			// mnuToolsStyleOutlook
			// 
			this.mnuToolsStyleOutlook.Index = 1;
			this.mnuToolsStyleOutlook.RadioCheck = true;
			this.mnuToolsStyleOutlook.Text = "Outlook 98";
			this.mnuToolsStyleOutlook.Click += new System.EventHandler(this.mnuToolsStyleOutlook_Click);
			// 
			// mnuToolsStyleVisualStudio
			// 
			this.mnuToolsStyleVisualStudio.Index = 2;
			this.mnuToolsStyleVisualStudio.RadioCheck = true;
			this.mnuToolsStyleVisualStudio.Text = "&Visual Studio";
			this.mnuToolsStyleVisualStudio.Click += new System.EventHandler(this.mnuToolsStyleVisualStudio_Click);
			// 
			// mnuToolsStyleOfficeXP
			// 
			this.mnuToolsStyleOfficeXP.Index = 3;
			this.mnuToolsStyleOfficeXP.Text = "O&ffice XP";
			this.mnuToolsStyleOfficeXP.Click += new System.EventHandler(this.mnuToolsStyleOfficeXP_Click);
			// 
			// mnuToolsStyleOffice
			// 
			this.mnuToolsStyleOffice.Index = 4;
			this.mnuToolsStyleOffice.Text = "Office &2000";
			this.mnuToolsStyleOffice.Click += new System.EventHandler(this.mnuToolsStyleOffice_Click);
			// 
			// mnuToolsView
			// 
			this.mnuToolsView.Index = 3;
			this.mnuToolsView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.mnuToolsViewLargeIcons,
																						 this.mnuToolsViewSmallIcons});
			this.mnuToolsView.Text = "&View";
			this.mnuToolsView.Popup += new System.EventHandler(this.mnuToolsView_Popup);
			// 
			// mnuToolsViewLargeIcons
			// 
			this.mnuToolsViewLargeIcons.Checked = true;
			this.mnuToolsViewLargeIcons.Index = 0;
			this.mnuToolsViewLargeIcons.RadioCheck = true;
			this.mnuToolsViewLargeIcons.Text = "&Large Icons";
			this.mnuToolsViewLargeIcons.Click += new System.EventHandler(this.mnuToolsViewLargeIcons_Click);
			// 
			// mnuToolsViewSmallIcons
			// 
			this.mnuToolsViewSmallIcons.Index = 1;
			this.mnuToolsViewSmallIcons.RadioCheck = true;
			this.mnuToolsViewSmallIcons.Text = "&Small Icons";
			this.mnuToolsViewSmallIcons.Click += new System.EventHandler(this.mnuToolsViewSmallIcons_Click);
			// 
			// mnuToolsSep2
			// 
			this.mnuToolsSep2.Index = 4;
			this.mnuToolsSep2.Text = "-";
			// 
			// mnuToolsShowSingleGroup
			// 
			this.mnuToolsShowSingleGroup.Checked = true;
			this.mnuToolsShowSingleGroup.Index = 5;
			this.mnuToolsShowSingleGroup.Text = "S&how Single Group";
			this.mnuToolsShowSingleGroup.Click += new System.EventHandler(this.mnuToolsShowSingleGroup_Click);
			// 
			// mnuToolsItemsStayDown
			// 
			this.mnuToolsItemsStayDown.Index = 6;
			this.mnuToolsItemsStayDown.Text = "&Items Stay Down";
			this.mnuToolsItemsStayDown.Click += new System.EventHandler(this.mnuToolsItemsStayDown_Click);
			// 
			// mnuToolsItemsMove
			// 
			this.mnuToolsItemsMove.Index = 7;
			this.mnuToolsItemsMove.Text = "Items &Move";
			this.mnuToolsItemsMove.Click += new System.EventHandler(this.mnuToolsItemsMove_Click);
			// 
			// mnuToolsItemsRaise
			// 
			this.mnuToolsItemsRaise.Index = 8;
			this.mnuToolsItemsRaise.Text = "Items &Raise with Hover";
			this.mnuToolsItemsRaise.Click += new System.EventHandler(this.mnuToolsItemsRaise_Click);
			// 
			// mnuToolsSep3
			// 
			this.mnuToolsSep3.Index = 9;
			this.mnuToolsSep3.Text = "-";
			// 
			// mnuToolsContainer
			// 
			this.mnuToolsContainer.Index = 10;
			this.mnuToolsContainer.Text = "Group 2 &Contains TreeView";
			this.mnuToolsContainer.Click += new System.EventHandler(this.mnuToolsContainer_Click);
			// 
			// mnuToolsThemes
			// 
			this.mnuToolsThemes.Index = 11;
			this.mnuToolsThemes.Text = "Use &XP Themes";
			this.mnuToolsThemes.Click += new System.EventHandler(this.mnuToolsThemes_Click);
			// 
			// mnuHelp
			// 
			this.mnuHelp.Index = 2;
			this.mnuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuHelpAbout});
			this.mnuHelp.Text = "&Help";
			// 
			// mnuHelpAbout
			// 
			this.mnuHelpAbout.Index = 0;
			this.mnuHelpAbout.Text = "&About...";
			this.mnuHelpAbout.Click += new System.EventHandler(this.mnuHelpAbout_Click);
			// 
			// buttonBar1
			// 
			this.buttonBar1.AllowDrop = true;
			this.buttonBar1.BackColorTo = System.Drawing.Color.Empty;
			this.buttonBar1.Dock = System.Windows.Forms.DockStyle.Left;
			this.buttonBar1.GroupContextMenu = this.mnuContextGroups;
			this.buttonBar1.Groups.AddRange(new GallaVio.Windows.Controls.ButtonBar.Group[] {
																								new GallaVio.Windows.Controls.ButtonBar.Group("ButtonBar Shortcuts", 3, new GallaVio.Windows.Controls.ButtonBar.Item[] {
																									new GallaVio.Windows.Controls.ButtonBar.Item("ButtonBar Today", 0, 0),
																									new GallaVio.Windows.Controls.ButtonBar.Item("Inbox (1)", 1, 1, System.Drawing.SystemColors.ControlText,
																										"Inbox (1)", true, false, null, true),
																									new GallaVio.Windows.Controls.ButtonBar.Item("Calendar", 2, 2),
																									new GallaVio.Windows.Controls.ButtonBar.Item("Deleted Items", 4, 4)}),
																								new GallaVio.Windows.Controls.ButtonBar.Group("Web Shortcuts", "Web Shortcuts",
																									GallaVio.Windows.Controls.ButtonBarView.SmallIcons,
																									System.Drawing.Color.Transparent, System.Drawing.Color.Transparent,
																									GallaVio.Windows.Controls.FillStyle.Inherit,
																									((System.Drawing.Image)((System.Drawing.Bitmap)(resources.GetObject("buttonBar1.Groups.Groups")))), true,
																									null, true, 0, null, new GallaVio.Windows.Controls.ButtonBar.Item[] {
																										new GallaVio.Windows.Controls.ButtonBar.Item("GallaVio Web Site",
																											5, 5, System.Drawing.Color.White, "GallaVio Web Site",
																											true, true, "http://www.vendor.example/net/",
																											true),
																										new GallaVio.Windows.Controls.ButtonBar.Item("Component Source", 5, 5,
																											System.Drawing.Color.PaleGreen, "Component Source",
																											false, true, "http://www.componentsource.com/Browse.asp?G=5&GroupCode=DEVPOW",
																											true)})});
			this.buttonBar1.GroupSelected = 0;
			this.buttonBar1.ItemBackColorTo = System.Drawing.Color.Empty;
			this.buttonBar1.ItemContextMenu = this.mnuContextItems;
			this.buttonBar1.ItemDownBackColorTo = System.Drawing.Color.Empty;
			this.buttonBar1.ItemHoverBackColorTo = System.Drawing.Color.Empty;
			this.buttonBar1.LargeImageList = this.imageList2;
			this.buttonBar1.Location = new System.Drawing.Point(0, 25);
			this.buttonBar1.Name = "buttonBar1";
			this.buttonBar1.Size = new System.Drawing.Size(120, 428);
			this.buttonBar1.SmallImageList = this.imageList1;
			this.buttonBar1.TabIndex = 1;
			this.buttonBar1.SyncToolTip += new GallaVio.Windows.Controls.ButtonBar.SyncToolTipEventHandler(this.buttonBar1_SyncToolTip);
			this.buttonBar1.GroupDragDrop += new GallaVio.Windows.Controls.ButtonBar.GroupDragEventHandler(this.buttonBar1_GroupDragDrop);
			this.buttonBar1.ItemDragStart += new GallaVio.Windows.Controls.ButtonBar.ItemDragStartEventHandler(this.buttonBar1_ItemDragStart);
			this.buttonBar1.ItemClick += new GallaVio.Windows.Controls.ButtonBar.ItemEventHandler(this.buttonBar1_ItemClick);
			this.buttonBar1.GroupDragStart += new GallaVio.Windows.Controls.ButtonBar.GroupDragStartEventHandler(this.buttonBar1_GroupDragStart);
			this.buttonBar1.GroupScrolled += new GallaVio.Windows.Controls.ButtonBar.GroupScrollEventHandler(this.buttonBar1_GroupScrolled);
			this.buttonBar1.ItemMouseUp += new GallaVio.Windows.Controls.ButtonBar.ItemMouseEventHandler(this.buttonBar1_ItemMouseUp);
			this.buttonBar1.GroupClick += new GallaVio.Windows.Controls.ButtonBar.GroupEventHandler(this.buttonBar1_GroupClick);
			this.buttonBar1.GroupDragOver += new GallaVio.Windows.Controls.ButtonBar.GroupDragEventHandler(this.buttonBar1_GroupDragOver);
			this.buttonBar1.GroupMouseUp += new GallaVio.Windows.Controls.ButtonBar.GroupMouseEventHandler(this.buttonBar1_GroupMouseUp);
			this.buttonBar1.GroupRenamed += new GallaVio.Windows.Controls.ButtonBar.GroupRenamedEventHandler(this.buttonBar1_GroupRenamed);
			this.buttonBar1.ItemDragOver += new GallaVio.Windows.Controls.ButtonBar.ItemDragEventHandler(this.buttonBar1_ItemDragOver);
			this.buttonBar1.GroupMouseDown += new GallaVio.Windows.Controls.ButtonBar.GroupMouseEventHandler(this.buttonBar1_GroupMouseDown);
			this.buttonBar1.ItemDragDrop += new GallaVio.Windows.Controls.ButtonBar.ItemDragEventHandler(this.buttonBar1_ItemDragDrop);
			this.buttonBar1.ItemRenamed += new GallaVio.Windows.Controls.ButtonBar.ItemRenamedEventHandler(this.buttonBar1_ItemRenamed);
			this.buttonBar1.ItemMouseDown += new GallaVio.Windows.Controls.ButtonBar.ItemMouseEventHandler(this.buttonBar1_ItemMouseDown);
			// 
			// mnuContextGroups
			// 
			this.mnuContextGroups.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							 this.mnuContextGroupRename,
																							 this.mnuContextGroupEnabled,
																							 this.mnuContextGroupDelete,
																							 this.mnuContextGroupsSep1,
																							 this.mnuContextGroupLarge,
																							 this.mnuContextGroupSmall});
			// 
			// mnuContextGroupRename
			// 
			this.mnuContextGroupRename.Index = 0;
			this.mnuContextGroupRename.Text = "&Rename Group...";
			this.mnuContextGroupRename.Click += new System.EventHandler(this.mnuContextGroupRename_Click);
			// 
			// mnuContextGroupEnabled
			// 
			this.mnuContextGroupEnabled.Checked = true;
			this.mnuContextGroupEnabled.Index = 1;
			this.mnuContextGroupEnabled.Text = "&Enabled";
			this.mnuContextGroupEnabled.Click += new System.EventHandler(this.mnuContextGroupEnabled_Click);
			// 
			// mnuContextGroupDelete
			// 
			this.mnuContextGroupDelete.Index = 2;
			this.mnuContextGroupDelete.Text = "&Delete...";
			this.mnuContextGroupDelete.Click += new System.EventHandler(this.mnuContextGroupDelete_Click);
			// 
			// mnuContextGroupsSep1
			// 
			this.mnuContextGroupsSep1.Index = 3;
			this.mnuContextGroupsSep1.Text = "-";
			// 
			// mnuContextGroupLarge
			// 
			this.mnuContextGroupLarge.Checked = true;
			this.mnuContextGroupLarge.Index = 4;
			this.mnuContextGroupLarge.RadioCheck = true;
			this.mnuContextGroupLarge.Text = "&Large Icons";
			this.mnuContextGroupLarge.Click += new System.EventHandler(this.mnuContextGroupLarge_Click);
			// 
			// mnuContextGroupSmall
			// 
			this.mnuContextGroupSmall.Index = 5;
			this.mnuContextGroupSmall.RadioCheck = true;
			this.mnuContextGroupSmall.Text = "&Small Icons";
			this.mnuContextGroupSmall.Click += new System.EventHandler(this.mnuContextGroupSmall_Click);
			// 
			// mnuContextItems
			// 
			this.mnuContextItems.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							this.mnuContextRenameItem,
																							this.mnuContextItemEnabled,
																							this.mnuContextItemDelete,
																							this.mnuContextItemSep1,
																							this.mnuContextItemProperties});
			// 
			// mnuContextRenameItem
			// 
			this.mnuContextRenameItem.Index = 0;
			this.mnuContextRenameItem.Text = "&Rename Item...";
			this.mnuContextRenameItem.Click += new System.EventHandler(this.mnuContextRenameItem_Click);
			// 
			// mnuContextItemEnabled
			// 
			this.mnuContextItemEnabled.Checked = true;
			this.mnuContextItemEnabled.Index = 1;
			this.mnuContextItemEnabled.Text = "&Enabled";
			this.mnuContextItemEnabled.Click += new System.EventHandler(this.mnuContextItemEnabled_Click);
			// 
			// mnuContextItemDelete
			// 
			this.mnuContextItemDelete.Index = 2;
			this.mnuContextItemDelete.Text = "&Delete...";
			this.mnuContextItemDelete.Click += new System.EventHandler(this.mnuContextItemDelete_Click);
			// 
			// mnuContextItemSep1
			// 
			this.mnuContextItemSep1.Index = 3;
			this.mnuContextItemSep1.Text = "-";
			// 
			// mnuContextItemProperties
			// 
			this.mnuContextItemProperties.Index = 4;
			this.mnuContextItemProperties.Text = "P&roperties";
			this.mnuContextItemProperties.Click += new System.EventHandler(this.mnuContextItemProperties_Click);
			// 
			// imageList2
			// 
			this.imageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList2.ImageSize = new System.Drawing.Size(32, 32);
			this.imageList2.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList2.ImageStream")));
			this.imageList2.TransparentColor = System.Drawing.Color.Magenta;
			// 
			// treeView1
			// 
			this.treeView1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.treeView1.ImageList = this.imageList1;
			this.treeView1.Location = new System.Drawing.Point(440, 16);
			this.treeView1.Name = "treeView1";
			this.treeView1.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
																				  new System.Windows.Forms.TreeNode("ButtonBar Today", new System.Windows.Forms.TreeNode[] {
																																								new System.Windows.Forms.TreeNode("Inbox (1)"),
																																								new System.Windows.Forms.TreeNode("Calendar"),
																																								new System.Windows.Forms.TreeNode("Deleted Items")})});
			this.treeView1.Size = new System.Drawing.Size(136, 24);
			this.treeView1.TabIndex = 5;
			this.treeView1.Visible = false;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(120, 25);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 428);
			this.splitter1.TabIndex = 2;
			this.splitter1.TabStop = false;
			// 
			// tabPageProperties
			// 
			this.tabPageProperties.Controls.AddRange(new System.Windows.Forms.Control[] {
																							this.cmbColors,
																							this.btnFlashSelectedGroup,
																							this.picProperties,
																							this.propertyGrid1});
			this.tabPageProperties.Location = new System.Drawing.Point(4, 23);
			this.tabPageProperties.Name = "tabPageProperties";
			this.tabPageProperties.Size = new System.Drawing.Size(561, 401);
			this.tabPageProperties.TabIndex = 1;
			this.tabPageProperties.Text = "Properties";
			this.toolTip1.SetToolTip(this.tabPageProperties, "This page lets you experiment with the properties of the control.");
			// 
			// cmbColors
			// 
			this.cmbColors.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.cmbColors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbColors.Items.AddRange(new object[] {
														   "Style Defaults",
														   "Faded Style Defaults",
														   "Reds",
														   "Blues",
														   "Greens"});
			this.cmbColors.Location = new System.Drawing.Point(8, 56);
			this.cmbColors.Name = "cmbColors";
			this.cmbColors.Size = new System.Drawing.Size(236, 20);
			this.cmbColors.TabIndex = 1;
			this.toolTip1.SetToolTip(this.cmbColors, "New in Version 1.2.0 - gradient fade colors - you can try some examples by select" +
				"ing from this list");
			this.cmbColors.SelectedIndexChanged += new System.EventHandler(this.cmbColors_SelectedIndexChanged);
			// 
			// btnFlashSelectedGroup
			// 
			this.btnFlashSelectedGroup.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.btnFlashSelectedGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnFlashSelectedGroup.Location = new System.Drawing.Point(8, 8);
			this.btnFlashSelectedGroup.Name = "btnFlashSelectedGroup";
			this.btnFlashSelectedGroup.Size = new System.Drawing.Size(236, 40);
			this.btnFlashSelectedGroup.TabIndex = 0;
			this.btnFlashSelectedGroup.Text = "Flash Selected Group";
			this.toolTip1.SetToolTip(this.btnFlashSelectedGroup, "Toggles flashing the current group header.");
			this.btnFlashSelectedGroup.Click += new System.EventHandler(this.btnFlashSelectedGroup_Click);
			// 
			// picProperties
			// 
			this.picProperties.Dock = System.Windows.Forms.DockStyle.Fill;
			this.picProperties.Name = "picProperties";
			this.picProperties.Size = new System.Drawing.Size(257, 401);
			this.picProperties.TabIndex = 1;
			this.picProperties.TabStop = false;
			// 
			// propertyGrid1
			// 
			this.propertyGrid1.CommandsVisibleIfAvailable = true;
			this.propertyGrid1.Cursor = System.Windows.Forms.Cursors.Default;
			this.propertyGrid1.Dock = System.Windows.Forms.DockStyle.Right;
			this.propertyGrid1.HelpVisible = false;
			this.propertyGrid1.LargeButtons = false;
			this.propertyGrid1.LineColor = System.Drawing.SystemColors.ScrollBar;
			this.propertyGrid1.Location = new System.Drawing.Point(257, 0);
			this.propertyGrid1.Name = "propertyGrid1";
			this.propertyGrid1.SelectedObject = this.buttonBar1;
			this.propertyGrid1.Size = new System.Drawing.Size(304, 401);
			this.propertyGrid1.TabIndex = 3;
			this.propertyGrid1.Text = "propertyGrid1";
			this.propertyGrid1.ToolbarVisible = false;
			this.propertyGrid1.ViewBackColor = System.Drawing.SystemColors.Window;
			this.propertyGrid1.ViewForeColor = System.Drawing.SystemColors.WindowText;
			this.propertyGrid1.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.propertyGrid1_PropertyValueChanged);
			// 
			// tabPageEvents
			// 
			this.tabPageEvents.Controls.AddRange(new System.Windows.Forms.Control[] {
																						this.listView1});
			this.tabPageEvents.Location = new System.Drawing.Point(4, 23);
			this.tabPageEvents.Name = "tabPageEvents";
			this.tabPageEvents.Size = new System.Drawing.Size(561, 401);
			this.tabPageEvents.TabIndex = 2;
			this.tabPageEvents.Text = "Events";
			this.toolTip1.SetToolTip(this.tabPageEvents, "This page shows the events coming from the control.");
			// 
			// listView1
			// 
			this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						this.columnHeader1,
																						this.columnHeader2});
			this.listView1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.listView1.Font = new System.Drawing.Font("Trebuchet MS", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.listView1.FullRowSelect = true;
			this.listView1.Name = "listView1";
			this.listView1.Size = new System.Drawing.Size(561, 401);
			this.listView1.SmallImageList = this.imageList1;
			this.listView1.TabIndex = 1;
			this.listView1.View = System.Windows.Forms.View.Details;
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "Time";
			this.columnHeader1.Width = 100;
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "Message";
			this.columnHeader2.Width = 370;
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.tabPageWelcome,
																					  this.tabPageProperties,
																					  this.tabPageEvents});
			this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl1.ImageList = this.imageList1;
			this.tabControl1.Location = new System.Drawing.Point(123, 25);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(569, 428);
			this.tabControl1.TabIndex = 4;
			// 
			// tabPageWelcome
			// 
			this.tabPageWelcome.Controls.AddRange(new System.Windows.Forms.Control[] {
																						 this.richTextBox1});
			this.tabPageWelcome.Location = new System.Drawing.Point(4, 25);
			this.tabPageWelcome.Name = "tabPageWelcome";
			this.tabPageWelcome.Size = new System.Drawing.Size(561, 399);
			this.tabPageWelcome.TabIndex = 0;
			this.tabPageWelcome.Text = "Welcome";
			// 
			// richTextBox1
			// 
			this.richTextBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.richTextBox1.Name = "richTextBox1";
			this.richTextBox1.ReadOnly = true;
			this.richTextBox1.Size = new System.Drawing.Size(561, 399);
			this.richTextBox1.TabIndex = 5;
			this.richTextBox1.Text = "Welcome to the example application for GallaVio ButtonBar .NET Version 1.2.0\n\nD" +
				"evPower Button Bar .NET lets you easily build a modern user interface like thos" +
				"e used in Microsoft products such as Outlook, Visual Studio and Office using na" +
				"tive .NET code. The component features a collection based object model designed" +
				" to fit in with the Windows Forms controls supplied with .NET - if you have use" +
				"d the Windows Forms ListView or Toolbar, you will feel at home with the Button " +
				"Bar.\n\nSummary of the main new features in Version 1.2.0:\n* Office XP / Offi" +
				"ce visual styles.\n* Support for themes under Windows XP™.\n* Gradient colors " +
				"and fill styles can be set for Items and Groups.\n* Group and Item fonts can n" +
				"ow be specified separately.\n* Support for Antialiasing text including ClearTy" +
				"pe™ under Windows XP™.\n* Support for RightToLeft layouts.\n* Hover / Down Color" +
				"s can be set for Group header buttons.\n* Text alignment and line wrapping ca" +
				"n be customised.\n* Scroll button colors can be customised.\n* Groups can cont" +
				"ain child controls.\n* Item Image sizes are now taken from the ImageList rathe" +
				"r than being fixed to 32x32 or 16x16.\n\nThe main objects in the control are" +
				" Items (buttons such as \"Inbox\" to the left), which are contained within Group" +
				"s (e.g. \"Web Shortcuts\"). Button Bar .NET lets you tailor the user experience -" +
				" you have complete control over colors, font and cursors at both design and run" +
				" time - you can experiment with these under the \"properties\" tab. Item buttons" +
				" can be static (Outlook style), movable (like clicking a toolbar button), or st" +
				"ay pressed (like a check button) when the user clicks them, you can choose soun" +
				"d files to be played when a user clicks on a Group or Item and you can enable o" +
				"r disable smooth sliding. Single Group heading buttons can be hidden to achieve " +
				"the look used in Microsoft® Project™. Groups and Items can be navigated by using" +
				" a Mouse Wheel, enabled or disabled, set to be visible or invisible, or renamed" +
				" by the user at run time.\n\nThe component takes full advantage of the Visual" +
				" Studio .NET Windows Forms designer, with settings and content set within the s" +
				"tandard property browser and then persisted with the Windows Forms code generat" +
				"or. Button Bar .NET integrates with the standard Windows Forms components - ima" +
				"ges are chosen from ImageLists and ContextMenus can be set for Groups and Items." +
				" Finally, the component allows a group or all groups to be serialised into XML, " +
				"or recreated from XML at run time, allowing you to create the contents for a sp" +
				"ecific user from a Web Service or database.\n\nMost of these features can be " +
				"tried out with this application - check out the Tools menu, Properties tab and" +
				" the toolbar buttons.\n\nFor more information, see http://www.vendor.example/but" +
				"tonbar.net/";
			this.richTextBox1.LinkClicked += new System.Windows.Forms.LinkClickedEventHandler(this.richTextBox1_LinkClicked);
			// 
			// frmMain
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(692, 453);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.treeView1,
																		  this.tabControl1,
																		  this.splitter1,
																		  this.buttonBar1,
																		  this.toolBar1});
			this.Font = new System.Drawing.Font("Trebuchet MS", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.mainMenu1;
			this.Name = "frmMain";
			this.Text = "GallaVio Button Bar .NET C# Example";
			this.Load += new System.EventHandler(this.frmMain_Load);
			this.tabPageProperties.ResumeLayout(false);
			this.tabPageEvents.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPageWelcome.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Windows Forms and OLE drag and drop need a single-threaded apartment, and DoDragDrop in
		/// the drag-start handlers relies on it.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// The handler is attached before Application.Run, so an exception that escapes any UI
			// event handler shows a message box and the message loop keeps running. This includes
			// the rethrows in GroupDragDrop and a failed XML load.
			Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(Application_ThreadException);
			Application.Run(new frmMain());
		}

		/// <summary>
		/// Shows an exception that no handler caught, and the program goes on.
		/// </summary>
		private static void Application_ThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
		{
			// Only the exception message is shown. The type and stack trace are dropped.
			MessageBox.Show(e.Exception.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		#region Main Menu

		private void mnuFileExit_Click(object sender, System.EventArgs e)
		{
			// Closing the main form ends Application.Run and so the program.
			Close();
		}

		private void mnuToolsGetSelectedGroup_Click(object sender, System.EventArgs e)
		{
			// Reports the selected group's text, or shows an error box when the bar has no
			// selected group.
			if (buttonBar1.SelectedGroup != null)
			{
				MessageBox.Show("Selected group is '" + buttonBar1.SelectedGroup.Text + "'", "Selected Group",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			else
			{
				MessageBox.Show("No selected group", "Selected Group",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void mnuToolsGetSelectedItem_Click(object sender, System.EventArgs e)
		{
			// Both levels are checked: a group must be selected and must itself have a selected
			// item before the item text is shown.
			if (buttonBar1.SelectedGroup != null)
			{
				if (buttonBar1.SelectedGroup.SelectedItem != null)
				{
					MessageBox.Show("Selected item is '" + buttonBar1.SelectedGroup.SelectedItem.Text + "'", "Selected Item",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
				else
				{
					MessageBox.Show("No selected item within the group", "Selected Item",
						MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
			else
			{
				MessageBox.Show("No selected group", "Selected Group",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void mnuToolsGetFirstVisibleItem_Click(object sender, System.EventArgs e)
		{
			// GetFirstVisible is called once for the null test and again to read the text.
			if (buttonBar1.GetFirstVisible() != null)
			{
				MessageBox.Show("First Visible item is '" + buttonBar1.GetFirstVisible().Text + "'", "First Visible Item",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			else
			{
				MessageBox.Show("No items available", "First Visible Item",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void mnuToolsStyle_Popup(object sender, System.EventArgs e)
		{
			// Rebuilds the radio checks from the bar's actual Style each time the submenu opens,
			// because the property grid can change Style without going through these menu items. A
			// style outside the five cases leaves the checks as they were.
			switch (buttonBar1.Style)
			{
				case GallaVio.Windows.Controls.ButtonBarStyle.OutlookXP:
					mnuToolsStyleOutlookXP.Checked = true;
					mnuToolsStyleOutlook.Checked = false;
					mnuToolsStyleVisualStudio.Checked = false;
					mnuToolsStyleOfficeXP.Checked = false;
					mnuToolsStyleOffice.Checked = false;
					break;
				case GallaVio.Windows.Controls.ButtonBarStyle.Outlook:
					mnuToolsStyleOutlookXP.Checked = false;
					mnuToolsStyleOutlook.Checked = true;
					mnuToolsStyleVisualStudio.Checked = false;
					mnuToolsStyleOfficeXP.Checked = false;
					mnuToolsStyleOffice.Checked = false;
					break;
				case GallaVio.Windows.Controls.ButtonBarStyle.VisualStudio:
					mnuToolsStyleOutlookXP.Checked = false;
					mnuToolsStyleOutlook.Checked = false;
					mnuToolsStyleVisualStudio.Checked = true;
					mnuToolsStyleOfficeXP.Checked = false;
					mnuToolsStyleOffice.Checked = false;
					break;
				case GallaVio.Windows.Controls.ButtonBarStyle.OfficeXP:
					mnuToolsStyleOutlookXP.Checked = false;
					mnuToolsStyleOutlook.Checked = false;
					mnuToolsStyleVisualStudio.Checked = false;
					mnuToolsStyleOfficeXP.Checked = true;
					mnuToolsStyleOffice.Checked = false;
					break;
				case GallaVio.Windows.Controls.ButtonBarStyle.Office:
					mnuToolsStyleOutlookXP.Checked = false;
					mnuToolsStyleOutlook.Checked = false;
					mnuToolsStyleVisualStudio.Checked = false;
					mnuToolsStyleOfficeXP.Checked = false;
					mnuToolsStyleOffice.Checked = true;
					break;
			}
		}

		private void mnuToolsStyleOutlookXP_Click(object sender, System.EventArgs e)
		{
			// Each style handler follows the same order: set the five radio checks, assign Style,
			// then re-read the item option toggles from the bar. The toggles then show whatever
			// values the bar holds after the style change.
			mnuToolsStyleOutlookXP.Checked = true;
			mnuToolsStyleOutlook.Checked = false;
			mnuToolsStyleVisualStudio.Checked = false;
			mnuToolsStyleOfficeXP.Checked = false;
			mnuToolsStyleOffice.Checked = false;
			buttonBar1.Style = GallaVio.Windows.Controls.ButtonBarStyle.OutlookXP;
			SyncItemOptions();
		}

		private void mnuToolsStyleOutlook_Click(object sender, System.EventArgs e)
		{
			mnuToolsStyleOutlookXP.Checked = false;
			mnuToolsStyleOutlook.Checked = true;
			mnuToolsStyleVisualStudio.Checked = false;
			mnuToolsStyleOfficeXP.Checked = false;
			mnuToolsStyleOffice.Checked = false;
			buttonBar1.Style = GallaVio.Windows.Controls.ButtonBarStyle.Outlook;
			SyncItemOptions();
		}

		private void mnuToolsStyleVisualStudio_Click(object sender, System.EventArgs e)
		{
			mnuToolsStyleOutlookXP.Checked = false;
			mnuToolsStyleOutlook.Checked = false;
			mnuToolsStyleVisualStudio.Checked = true;
			mnuToolsStyleOfficeXP.Checked = false;
			mnuToolsStyleOffice.Checked = false;
			buttonBar1.Style = GallaVio.Windows.Controls.ButtonBarStyle.VisualStudio;
			SyncItemOptions();
		}

		private void mnuToolsStyleOfficeXP_Click(object sender, System.EventArgs e)
		{
			mnuToolsStyleOutlookXP.Checked = false;
			mnuToolsStyleOutlook.Checked = false;
			mnuToolsStyleVisualStudio.Checked = false;
			mnuToolsStyleOfficeXP.Checked = true;
			mnuToolsStyleOffice.Checked = false;
			buttonBar1.Style = GallaVio.Windows.Controls.ButtonBarStyle.OfficeXP;
			SyncItemOptions();
		}

		private void mnuToolsStyleOffice_Click(object sender, System.EventArgs e)
		{
			mnuToolsStyleOutlookXP.Checked = false;
			mnuToolsStyleOutlook.Checked = false;
			mnuToolsStyleVisualStudio.Checked = false;
			mnuToolsStyleOfficeXP.Checked = false;
			mnuToolsStyleOffice.Checked = true;
			buttonBar1.Style = GallaVio.Windows.Controls.ButtonBarStyle.Office;
			SyncItemOptions();
		}

		private void SyncItemOptions()
		{
			// Copies five boolean properties of the bar into the Tools menu checks. It runs on
			// load, after each style menu click, and after property-grid edits to the labels
			// listed in propertyGrid1_PropertyValueChanged. The container check is not part of it.
			mnuToolsItemsMove.Checked = buttonBar1.ItemsMoveWithClick;
			mnuToolsItemsRaise.Checked = buttonBar1.ItemsRaiseWithHover;
			mnuToolsItemsStayDown.Checked = buttonBar1.ItemsStayDownWithClick;
			mnuToolsShowSingleGroup.Checked = buttonBar1.ShowSingleGroup;
			mnuToolsThemes.Checked = buttonBar1.UseThemes;
		}

		private void mnuToolsView_Popup(object sender, System.EventArgs e)
		{
			// With no selected group the view checks keep their previous state. Any View value
			// other than the two cases is ignored.
			if (buttonBar1.SelectedGroup != null)
			{
				switch (buttonBar1.SelectedGroup.View)
				{
					case GallaVio.Windows.Controls.ButtonBarView.LargeIcons:
						mnuToolsViewLargeIcons.Checked = true;
						mnuToolsViewSmallIcons.Checked = false;
						break;
					case GallaVio.Windows.Controls.ButtonBarView.SmallIcons:
						mnuToolsViewLargeIcons.Checked = false;
						mnuToolsViewSmallIcons.Checked = true;
						break;
				}
			}
		}

		private void mnuToolsViewLargeIcons_Click(object sender, System.EventArgs e)
		{
			// The radio checks change even when no group is selected, but the view is only applied
			// to a selected group.
			mnuToolsViewLargeIcons.Checked = true;
			mnuToolsViewSmallIcons.Checked = false;
			if (buttonBar1.SelectedGroup != null)
			{
				buttonBar1.SelectedGroup.View = GallaVio.Windows.Controls.ButtonBarView.LargeIcons;
			}
		}

		private void mnuToolsViewSmallIcons_Click(object sender, System.EventArgs e)
		{
			mnuToolsViewLargeIcons.Checked = false;
			mnuToolsViewSmallIcons.Checked = true;
			if (buttonBar1.SelectedGroup != null)
			{
				buttonBar1.SelectedGroup.View = GallaVio.Windows.Controls.ButtonBarView.SmallIcons;
			}
		}

		private void mnuToolsShowSingleGroup_Click(object sender, System.EventArgs e)
		{
			// Toggle handlers flip the menu check first and then write the check into the bar, so
			// the check decides the new value.
			mnuToolsShowSingleGroup.Checked = !mnuToolsShowSingleGroup.Checked;
			buttonBar1.ShowSingleGroup = mnuToolsShowSingleGroup.Checked;
		}

		private void mnuToolsItemsStayDown_Click(object sender, System.EventArgs e)
		{
			mnuToolsItemsStayDown.Checked = !mnuToolsItemsStayDown.Checked;
			buttonBar1.ItemsStayDownWithClick = mnuToolsItemsStayDown.Checked;
			// Refreshes the grid so its bound bar shows the value just changed from the menu.
			propertyGrid1.Refresh();
		}

		private void mnuToolsItemsMove_Click(object sender, System.EventArgs e)
		{
			mnuToolsItemsMove.Checked = !mnuToolsItemsMove.Checked;
			buttonBar1.ItemsMoveWithClick = mnuToolsItemsMove.Checked;
			propertyGrid1.Refresh();
		}

		private void mnuToolsItemsRaise_Click(object sender, System.EventArgs e)
		{
			mnuToolsItemsRaise.Checked = !mnuToolsItemsRaise.Checked;
			buttonBar1.ItemsRaiseWithHover = mnuToolsItemsRaise.Checked;
			propertyGrid1.Refresh();
		}

		private void mnuToolsContainer_Click(object sender, System.EventArgs e)
		{
			// The check flips even when the bar has fewer than two groups. In that case nothing is
			// attached and nothing is detached.
			mnuToolsContainer.Checked = !mnuToolsContainer.Checked;
			if (buttonBar1.Groups.Count > 1)
			{
				if (mnuToolsContainer.Checked)
				{
					// The second group (index 1) receives treeView1, which the designer created
					// hidden on the form itself.
					buttonBar1.Groups[1].ChildControl = this.treeView1;
				}
				else
				{
					// The tree is hidden before it is detached, so it does not stay visible on the
					// form once no group hosts it.
					this.treeView1.Visible = false;
					buttonBar1.Groups[1].ChildControl = null;
				}

			}
		}

		private void mnuToolsThemes_Click(object sender, System.EventArgs e)
		{
			mnuToolsThemes.Checked = !mnuToolsThemes.Checked;
			buttonBar1.UseThemes = mnuToolsThemes.Checked;
			propertyGrid1.Refresh();
		}

		private void mnuHelpAbout_Click(object sender, System.EventArgs e)
		{
			buttonBar1.About();
		}

		#endregion

		#region Event Handlers

		private void buttonBar1_GroupClick(object sender, GallaVio.Windows.Controls.ButtonBar.GroupEventArgs e)
		{
			// After logging, the view checks are set from SelectedGroup rather than from e.Group.
			// Any view other than LargeIcons counts as small icons.
			LogMsg(e.Group.Text + " group clicked");
			if (buttonBar1.SelectedGroup.View == GallaVio.Windows.Controls.ButtonBarView.LargeIcons)
			{
				mnuToolsViewLargeIcons.Checked = true;
				mnuToolsViewSmallIcons.Checked = false;
			}
			else
			{
				mnuToolsViewLargeIcons.Checked = false;
				mnuToolsViewSmallIcons.Checked = true;
			}
		}

		private void buttonBar1_GroupMouseUp(object sender, GallaVio.Windows.Controls.ButtonBar.GroupMouseEventArgs e)
		{
			// Besides logging, a right-button release records the group and presets the group
			// context menu's Enabled and Large/Small checks from it. Any other button forgets the
			// group, so a later context command does nothing.
			LogMsg(e.Group.Text + " group: " + e.Button.ToString() + " button up.");
			if (e.Button == MouseButtons.Right)
			{
				mouseGroup = e.Group;
				mnuContextGroupEnabled.Checked = mouseGroup.Enabled;
				if (mouseGroup.View == GallaVio.Windows.Controls.ButtonBarView.LargeIcons)
				{
					mnuContextGroupLarge.Checked = true;
					mnuContextGroupSmall.Checked = false;
				}
				else
				{
					mnuContextGroupLarge.Checked = false;
					mnuContextGroupSmall.Checked = true;
				}
			}
			else
			{
				mouseGroup = null;
			}
		}

		private void buttonBar1_ItemClick(object sender, GallaVio.Windows.Controls.ButtonBar.ItemEventArgs e)
		{
			// The log line reads the clicked item's parent group's SelectedItem, so it shows which
			// item the group holds as selected after the click.
			LogMsg(e.Item.Text + " item clicked - " + e.Item.Parent.SelectedItem.Text + " is selected item");
			// Only a non-empty Tag launches anything. It goes through the shell, so a URL opens in
			// the browser and a file path opens in its associated program.
			if ((e.Item.Tag != null) && (e.Item.Tag.ToString().Length > 0))
			{
				OpenWithShell(e.Item.Tag.ToString());
			}
		}

		private void buttonBar1_ItemMouseUp(object sender, GallaVio.Windows.Controls.ButtonBar.ItemMouseEventArgs e)
		{
			// A right-button release records the item and sets the Enabled check of the item
			// context menu. Other buttons clear mouseItem.
			LogMsg(e.Item.Text + " item: " + e.Button.ToString() + " button up.");
			if (e.Button == MouseButtons.Right)
			{
				mouseItem = e.Item;
				mnuContextItemEnabled.Checked = mouseItem.Enabled;
			}
			else
			{
				mouseItem = null;
			}
		}

		private void buttonBar1_GroupMouseDown(object sender, GallaVio.Windows.Controls.ButtonBar.GroupMouseEventArgs e)
		{
			LogMsg(e.Group.Text + " group: " + e.Button.ToString() + " button down.");
		}

		private void buttonBar1_ItemMouseDown(object sender, GallaVio.Windows.Controls.ButtonBar.ItemMouseEventArgs e)
		{
			LogMsg(e.Item.Text + " item: " + e.Button.ToString() + " button down.");
		}

		private void buttonBar1_GroupDragStart(object sender, GallaVio.Windows.Controls.ButtonBar.GroupDragStartEventArgs e)
		{
			// Only the left button starts a drag. The Group object is the drag data, and All
			// allows every effect, so the drop target picks Move, Copy or Link.
			if (e.Button == MouseButtons.Left)
			{
				buttonBar1.DoDragDrop(e.Group, DragDropEffects.All);
			}
		}

		private void buttonBar1_GroupDragOver(object sender, GallaVio.Windows.Controls.ButtonBar.GroupDragEventArgs e)
		{
			// Effect rules shared with GroupDragDrop. A group from this bar moves, or copies with
			// Ctrl, and dropping it on itself gives None. A group from another bar copies, or
			// moves with Shift. For example, dragging "Web Shortcuts" over "ButtonBar Shortcuts"
			// in the same bar with Ctrl held gives Copy.
			if (e.Data.GetDataPresent(dragGroupType))
			{
				GallaVio.Windows.Controls.ButtonBar.Group source = (GallaVio.Windows.Controls.ButtonBar.Group) e.Data.GetData(dragGroupType);
				// A group's Parent is the bar that owns it, so comparing it with sender tells a
				// drag inside this bar from one coming from another bar.
				if (source.Parent == sender)
				{
					if (source == e.Group)
					{
						e.Effect = DragDropEffects.None;
					}
					else
					{
						e.Effect = DragDropEffects.Move;
						if ((e.KeyState & dragKeyCtl) == dragKeyCtl)
						{
							e.Effect = DragDropEffects.Copy;
						}
					}
				}
				else
				{
					e.Effect = DragDropEffects.Copy;
					if ((e.KeyState & dragKeyShift) == dragKeyShift)
					{
						e.Effect = DragDropEffects.Move;
					}
				}
				LogMsg(e.Group.Text + " group: drag over - group '" + source.Text + "'.");
			}
			else if (e.Data.GetDataPresent(dragItemType))
			{
				GallaVio.Windows.Controls.ButtonBar.Item source = (GallaVio.Windows.Controls.ButtonBar.Item) e.Data.GetData(dragItemType);
				// For an item, Parent is its group and Parent.Parent is the owning bar. An item
				// from any group of this bar therefore counts as an internal move.
				if (source.Parent.Parent == sender)
				{
					e.Effect = DragDropEffects.Move;
					if ((e.KeyState & dragKeyCtl) == dragKeyCtl)
					{
						e.Effect = DragDropEffects.Copy;
					}
				}
				else
				{
					e.Effect = DragDropEffects.Copy;
					if ((e.KeyState & dragKeyShift) == dragKeyShift)
					{
						e.Effect = DragDropEffects.Move;
					}
				}
				LogMsg(e.Group.Text + " group: drag over - item '" + source.Text + "'.");
			}
			else if (e.Data.GetDataPresent(dragFileNameType))
			{
				// File drags deliver every path, but only the first one is logged and used.
				string[] source = (string[]) e.Data.GetData(dragFileNameType);
				LogMsg(e.Group.Text + " group: drag over - first file '" + source[0] + "'.");
				// Link where the drag source allows it, else Copy, which a file manager offers.
				e.Effect = ((e.AllowedEffect & DragDropEffects.Link) == DragDropEffects.Link) ? DragDropEffects.Link : DragDropEffects.Copy;
			}
			else
			{
				// GetFormats(true) also lists formats the data can be converted to. Only the first
				// is logged, and Effect is not set for unknown data.
				string[] formatlist = e.Data.GetFormats(true);
				LogMsg(e.Group.Text + " group: drag over - Unknown data '" + formatlist[0] + ".");
			} 
		}

		private void buttonBar1_GroupDragDrop(object sender, GallaVio.Windows.Controls.ButtonBar.GroupDragEventArgs e)
		{
			// The drop re-derives the effect with the same rules as GroupDragOver, because the
			// value left in e.Effect is what DoDragDrop returns to the drag source. Both handlers
			// must change together.
			if (e.Data.GetDataPresent(dragGroupType))
			{
				// dropping a group
				GallaVio.Windows.Controls.ButtonBar.Group source = (GallaVio.Windows.Controls.ButtonBar.Group) e.Data.GetData(dragGroupType);
				if (source.Parent == sender)
				{
					// moving groups within our control
					if (source == e.Group)
					{
						e.Effect = DragDropEffects.None;
					}
					else
					{
						e.Effect = DragDropEffects.Move;
						if ((e.KeyState & dragKeyCtl) == dragKeyCtl)
						{
							e.Effect = DragDropEffects.Copy;
						}
					}
				}
				else
				{
					// dropping from another control
					e.Effect = DragDropEffects.Copy;
					if ((e.KeyState & dragKeyShift) == dragKeyShift)
					{
						e.Effect = DragDropEffects.Move;
					}
				}
				LogMsg(e.Group.Text + " group: drag drop - group '" + source.Text + "'.");
				
				// Removal happens before the insert index is read. Example: with groups A, B, C
				// and A moved onto C, the list after removal is B, C, IndexOf(C) is 1, and the
				// clone lands between them, giving B, A, C. A move that the insert refuses puts
				// the group back in its place.
				int sourceIndex = source.Parent.Groups.IndexOf(source);
				if (e.Effect == DragDropEffects.Move)
				{
					source.Parent.Groups.Remove(source);
				}

				if ((e.Effect == DragDropEffects.Copy) || (e.Effect == DragDropEffects.Move))
				{
					try
					{
						// A clone is inserted, never the dragged group. Copying A onto C in A, B,
						// C reads IndexOf(C) as 2 and gives A, B, A', C. For a move, the original
						// has already been removed.
						buttonBar1.Groups.Insert(buttonBar1.Groups.IndexOf(e.Group), source.Clone());
					}
					catch
					{
						if (e.Effect == DragDropEffects.Move)
							source.Parent.Groups.Insert(sourceIndex, source);
						// After any restore the exception is rethrown and reaches
						// Application_ThreadException.
						throw;
					}
				}
			}
			else if (e.Data.GetDataPresent(dragItemType))
			{
				// dropping an item, so add to cloned group
				GallaVio.Windows.Controls.ButtonBar.Item source = (GallaVio.Windows.Controls.ButtonBar.Item) e.Data.GetData(dragItemType);
				// Same effect rules as for groups, except that an item dropped onto its own group
				// is still allowed.
				if (source.Parent.Parent == sender)
				{
					// moving items within our control
					e.Effect = DragDropEffects.Move;
					if ((e.KeyState & dragKeyCtl) == dragKeyCtl)
					{
						e.Effect = DragDropEffects.Copy;
					}
				}
				else
				{
					// dropping from another control
					e.Effect = DragDropEffects.Copy;
					if ((e.KeyState & dragKeyShift) == dragKeyShift)
					{
						e.Effect = DragDropEffects.Move;
					}
				}
				LogMsg(e.Group.Text + " group: drag drop - item '" + source.Text + "'.");

				// A move that the target group refuses puts the item back in its place.
				int sourceIndex = source.Parent.Items.IndexOf(source);
				if (e.Effect == DragDropEffects.Move)
				{
					source.Parent.Items.Remove(source);
				}

				if ((e.Effect == DragDropEffects.Copy) || (e.Effect == DragDropEffects.Move))
				{
					// The drop row decides the position through GetNearestItem with the drop's Y
					// coordinate. A clone goes in front of the returned item, so dropping X on Q
					// in P, Q, R gives P, X, Q, R. With no usable item the clone is appended.
					GallaVio.Windows.Controls.ButtonBar.Item t = buttonBar1.GetNearestItem(e.Y, true);
					if ((t != null) && (t.Parent != e.Group))
					{
						// something weird happened when calculationg item position (maybe changes while dragging)
						t = null;
					}
					try
					{
						if (t != null)
						{
							e.Group.Items.Insert(e.Group.Items.IndexOf(t), source.Clone());
						}
						else
						{
							e.Group.Items.Add(source.Clone());
						}
					}
					catch
					{
						if (e.Effect == DragDropEffects.Move)
							source.Parent.Items.Insert(sourceIndex, source);
						// Rethrown so the failure reaches Application_ThreadException after the
						// item is restored.
						throw;
					}
				}
			}
			else if (e.Data.GetDataPresent(dragFileNameType))
			{
				// dropping a file list, so add items with standard file icons
				string[] source = (string[]) e.Data.GetData(dragFileNameType);
				// Only the first dropped path becomes an item. Any further files are ignored.
				LogMsg(e.Group.Text + " group: drag drop - first file '" + source[0] + "'.");

				// Each drop adds one image to both lists: the large list holds 32x32 images and
				// the small list 16x16. The indexes that Add returns are the new item's image
				// indexes.
				int largeIndex = imageList2.Images.Add(ShellAPI.ExtractIcon(source[0], true), Color.Transparent);
				int smallIndex = imageList1.Images.Add(ShellAPI.ExtractIcon(source[0], false), Color.Transparent);
				// The caption is the file name without its extension, so "C:\docs\report.txt"
				// becomes "report". The full path goes into Tag, which makes a later click open
				// the file through OpenWithShell, and into the tooltip.
				GallaVio.Windows.Controls.ButtonBar.Item t =
					new GallaVio.Windows.Controls.ButtonBar.Item(Path.GetFileNameWithoutExtension(source[0]), largeIndex, smallIndex);
				t.Tag = source[0];
				t.ToolTipText = source[0];
				GallaVio.Windows.Controls.ButtonBar.Item w = buttonBar1.GetNearestItem(e.Y, true);
				// As for items, a nearest item of another group falls back to appending.
				if ((w != null) && (w.Parent == e.Group))
				{
					e.Group.Items.Insert(e.Group.Items.IndexOf(w), t);
				}
				else
				{
					e.Group.Items.Add(t);
				}
				// The effect chosen in GroupDragOver stays.
			}
			else
			{
				string[] formatlist = e.Data.GetFormats(true);
				LogMsg(e.Group.Text + " group: drag drop - Unknown data '" + formatlist[0] + ".");
			} 
		}

		private void buttonBar1_ItemDragStart(object sender, GallaVio.Windows.Controls.ButtonBar.ItemDragStartEventArgs e)
		{
			// Same as group drags: only the left button starts a drag, and the Item object itself
			// is the data.
			if (e.Button == MouseButtons.Left)
			{
				buttonBar1.DoDragDrop(e.Item, DragDropEffects.All);
			}
		}

		private void buttonBar1_ItemDragOver(object sender, GallaVio.Windows.Controls.ButtonBar.ItemDragEventArgs e)
		{
			// Items as drop targets refuse dropped groups and items. File drags are only logged
			// and their Effect is left untouched.
			if (e.Data.GetDataPresent(dragGroupType))
			{
				GallaVio.Windows.Controls.ButtonBar.Group source = (GallaVio.Windows.Controls.ButtonBar.Group) e.Data.GetData(dragGroupType);
				e.Effect = DragDropEffects.None;
				LogMsg(e.Item.Text + " item: drag over - group '" + source.Text + "'.");
			}
			else if (e.Data.GetDataPresent(dragItemType))
			{
				GallaVio.Windows.Controls.ButtonBar.Item source = (GallaVio.Windows.Controls.ButtonBar.Item) e.Data.GetData(dragItemType);
				e.Effect = DragDropEffects.None;
				LogMsg(e.Item.Text + " item: drag over - item '" + source.Text + "'.");
			}
			else if (e.Data.GetDataPresent(dragFileNameType))
			{
				string[] source = (string[]) e.Data.GetData(dragFileNameType);
				LogMsg(e.Item.Text + " item: drag over - first file '" + source[0] + "'.");
			}
			else
			{
				string[] formatlist = e.Data.GetFormats(true);
				LogMsg(e.Item.Text + " item: drag over - Unknown data '" + formatlist[0] + ".");
			} 
		}

		private void buttonBar1_ItemDragDrop(object sender, GallaVio.Windows.Controls.ButtonBar.ItemDragEventArgs e)
		{
			// Drops onto an item only log. No format inserts anything here, and groups and items
			// are refused with None.
			if (e.Data.GetDataPresent(dragGroupType))
			{
				GallaVio.Windows.Controls.ButtonBar.Group source = (GallaVio.Windows.Controls.ButtonBar.Group) e.Data.GetData(dragGroupType);
				e.Effect = DragDropEffects.None;
				LogMsg(e.Item.Text + " item: drag drop - group '" + source.Text + "'.");
			}
			else if (e.Data.GetDataPresent(dragItemType))
			{
				GallaVio.Windows.Controls.ButtonBar.Item source = (GallaVio.Windows.Controls.ButtonBar.Item) e.Data.GetData(dragItemType);
				e.Effect = DragDropEffects.None;
				LogMsg(e.Item.Text + " item: drag drop - item '" + source.Text + "'.");
			}
			else if (e.Data.GetDataPresent(dragFileNameType))
			{
				string[] source = (string[]) e.Data.GetData(dragFileNameType);
				LogMsg(e.Item.Text + " item: drag drop - first file '" + source[0] + "'.");
			}
			else
			{
				string[] formatlist = e.Data.GetFormats(true);
				LogMsg(e.Item.Text + " item: drag drop - Unknown data '" + formatlist[0] + ".");
			} 
		}

		private void buttonBar1_GroupScrolled(object sender, GallaVio.Windows.Controls.ButtonBar.GroupScrollEventArgs e)
		{
			// The sender is cast to the bar so that the top item can be read after the scroll. The
			// text is read from whatever GetFirstVisible returns.
			LogMsg(e.Group.Text + " items scrolled " +
				(e.ScrolledUp?"up":"down") + " - top item now '" + ((GallaVio.Windows.Controls.ButtonBar) sender).GetFirstVisible().Text + "'");
		}

		private void buttonBar1_GroupRenamed(object sender, GallaVio.Windows.Controls.ButtonBar.GroupRenamedEventArgs e)
		{
			// The rename is kept only if the user answers Yes. Any other answer sets CancelEdit.
			// The message shows e.Group.Text beside e.NewText.
			e.CancelEdit = MessageBox.Show("Allow renaming of group '" +
				e.Group.Text + "' to '" + e.NewText + "' ?",
				"Allow Rename?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) != DialogResult.Yes;
		}

		private void buttonBar1_ItemRenamed(object sender, GallaVio.Windows.Controls.ButtonBar.ItemRenamedEventArgs e)
		{
			// Same confirmation as for groups, using e.Item.Text and e.NewText.
			e.CancelEdit = MessageBox.Show("Allow renaming of item '" + 
				e.Item.Text + "' to '" + e.NewText + "' ?",
				"Allow Rename?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) != DialogResult.Yes;
		}

		#endregion

		private void buttonBar1_SyncToolTip(object sender, GallaVio.Windows.Controls.ButtonBar.SyncToolTipEventArgs e)
		{
			// The form's one ToolTip is set on the sending control with the text the event
			// carries.
			this.toolTip1.SetToolTip((Control) sender, e.ToolTip);
		}

		private void frmMain_Load(object sender, System.EventArgs e)
		{
			// The bar's Version is appended to the window title once, on load.
			this.Text = this.Text + " v" + buttonBar1.Version.ToString();
			SyncItemOptions();

			// Relative paths resolve against the current directory. The sound is looked for there
			// first and then two folders up, which is the project folder when the program runs
			// from bin\Debug. If neither file exists, no click sound is set.
			if (File.Exists("GroupClick.wav"))
			{
				buttonBar1.GroupClickSound = "GroupClick.wav";
			}
			else if (File.Exists("..\\..\\GroupClick.wav"))
			{
				buttonBar1.GroupClickSound = "..\\..\\GroupClick.wav";
			}
			// Setting index 0 raises SelectedIndexChanged, which resets every bar colour to the
			// style defaults at startup.
			cmbColors.SelectedIndex = 0;
			this.treeView1.ExpandAll();
			// The third group is added only when IsFullVersion is true. All of its items have
			// large index -1 and small indexes 12 to 40 into imageList1, so they are meant for the
			// SmallIcons view the group is created with.
			if (buttonBar1.IsFullVersion)
			{
				buttonBar1.Groups.Add(new GallaVio.Windows.Controls.ButtonBar.Group("Visual Studio", "Visual Studio Style Items!",
					ButtonBarView.SmallIcons, 0, new GallaVio.Windows.Controls.ButtonBar.Item[]{
						new GallaVio.Windows.Controls.ButtonBar.Item("Pointer", -1, 12, "This is a copy of the Pointer button in VS.NET"),
						new GallaVio.Windows.Controls.ButtonBar.Item("Button", -1, 13),
						new GallaVio.Windows.Controls.ButtonBar.Item("CheckBox", -1, 14, "A simple Check Box button - styled like the VS.NET toolbox"),
						new GallaVio.Windows.Controls.ButtonBar.Item("CheckedListBox", -1, 15),
						new GallaVio.Windows.Controls.ButtonBar.Item("ColorDialog", -1, 16),
						new GallaVio.Windows.Controls.ButtonBar.Item("ComboBox", -1, 17),
						new GallaVio.Windows.Controls.ButtonBar.Item("ContextMenu", -1, 18),
						new GallaVio.Windows.Controls.ButtonBar.Item("DataGrid", -1, 19),
						new GallaVio.Windows.Controls.ButtonBar.Item("DateTimePicker", -1, 20),
						new GallaVio.Windows.Controls.ButtonBar.Item("DomainUpDown", -1, 21),
						new GallaVio.Windows.Controls.ButtonBar.Item("ErrorProvider", -1, 22),
						new GallaVio.Windows.Controls.ButtonBar.Item("FontDialog", -1, 23),
						new GallaVio.Windows.Controls.ButtonBar.Item("GroupBox", -1, 24),
						new GallaVio.Windows.Controls.ButtonBar.Item("HelpProvider", -1, 25),
						new GallaVio.Windows.Controls.ButtonBar.Item("HScrollBar", -1, 26),
						new GallaVio.Windows.Controls.ButtonBar.Item("ImageList", -1, 27),
						new GallaVio.Windows.Controls.ButtonBar.Item("Label", -1, 28),
						new GallaVio.Windows.Controls.ButtonBar.Item("LinkLabel", -1, 29),
						new GallaVio.Windows.Controls.ButtonBar.Item("ListBox", -1, 30),
						new GallaVio.Windows.Controls.ButtonBar.Item("ListView", -1, 31),
						new GallaVio.Windows.Controls.ButtonBar.Item("MainMenu", -1, 32),
						new GallaVio.Windows.Controls.ButtonBar.Item("MonthCalendar", -1, 33),
						new GallaVio.Windows.Controls.ButtonBar.Item("NotifyIcon", -1, 34),
						new GallaVio.Windows.Controls.ButtonBar.Item("NumericUpDown", -1, 35),
						new GallaVio.Windows.Controls.ButtonBar.Item("OpenFileDialog", -1, 36),
						new GallaVio.Windows.Controls.ButtonBar.Item("PageSetupDialog", -1, 37),
						new GallaVio.Windows.Controls.ButtonBar.Item("Panel", -1, 38),
						new GallaVio.Windows.Controls.ButtonBar.Item("PictureBox", -1, 39),
						new GallaVio.Windows.Controls.ButtonBar.Item("PrintDialog", -1, 40)
					}));
			}
		}

		private void mnuContextGroupEnabled_Click(object sender, System.EventArgs e)
		{
			// The check flips first and then sets the group's Enabled, matching the value
			// GroupMouseUp loaded into it.
			if (mouseGroup != null)
			{
				mnuContextGroupEnabled.Checked = !mnuContextGroupEnabled.Checked;
				mouseGroup.Enabled = mnuContextGroupEnabled.Checked;
			}
		}

		private void mnuContextGroupLarge_Click(object sender, System.EventArgs e)
		{
			if (mouseGroup != null)
			{
				// Sets the radio checks and the view of the group that was right-clicked, not of
				// the selected group.
				mnuContextGroupLarge.Checked = true;
				mnuContextGroupSmall.Checked = false;
				mouseGroup.View = GallaVio.Windows.Controls.ButtonBarView.LargeIcons;
			}
		}

		private void mnuContextGroupSmall_Click(object sender, System.EventArgs e)
		{
			if (mouseGroup != null)
			{
				mnuContextGroupLarge.Checked = false;
				mnuContextGroupSmall.Checked = true;
				mouseGroup.View = GallaVio.Windows.Controls.ButtonBarView.SmallIcons;
			}
		}

		private void mnuContextGroupRename_Click(object sender, System.EventArgs e)
		{
			if (mouseGroup != null)
			{
				// Starts in-place editing. The final name passes through buttonBar1_GroupRenamed,
				// which can still cancel it.
				mouseGroup.BeginEdit();
			}
		}

		private void mnuContextGroupDelete_Click(object sender, System.EventArgs e)
		{
			if (mouseGroup != null)
			{
				// After a Yes the group is removed from this bar's Groups and mouseGroup is
				// cleared, so later context commands do nothing until another right-click.
				if (MessageBox.Show("Are you sure you want to delete group '" + mouseGroup.Text + "'?",
					"Delete?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
				{
					buttonBar1.Groups.Remove(mouseGroup);
					mouseGroup = null;
				}
			}
		}

		private void mnuContextItemEnabled_Click(object sender, System.EventArgs e)
		{
			if (mouseItem != null)
			{
				// Flips the item's Enabled in step with the check that ItemMouseUp loaded.
				mnuContextItemEnabled.Checked = !mnuContextItemEnabled.Checked;
				mouseItem.Enabled = mnuContextItemEnabled.Checked;
			}
		}

		private void mnuContextRenameItem_Click(object sender, System.EventArgs e)
		{
			if (mouseItem != null)
			{
				// Begins in-place editing. buttonBar1_ItemRenamed confirms or cancels the new
				// text.
				mouseItem.BeginEdit();
			}
		}

		private void mnuContextItemProperties_Click(object sender, System.EventArgs e)
		{
			// Chooses the item in order: the last right-clicked item, then the selected group's
			// selected item. With neither, nothing opens.
			GallaVio.Windows.Controls.ButtonBar.Item i = null;
			if (mouseItem != null)
			{
				i = mouseItem;
			}
			else if ((buttonBar1.SelectedGroup != null) && (buttonBar1.SelectedGroup.SelectedItem != null))
			{
				i = buttonBar1.SelectedGroup.SelectedItem;
			}
			if (i != null)
			{
				if (prop != null)
				{
					// Any window already open is closed before the new one is made, so at most one
					// properties window exists.
					prop.Close();
					prop = null;
				}
				prop = new frmItemProperties(i);
				// Owner keeps the window above the main form and closes it together with the main
				// form.
				prop.Owner = this;
				prop.Show();
			}
		}

		private void mnuContextItemDelete_Click(object sender, System.EventArgs e)
		{
			if (mouseItem != null)
			{
				// The question names the item and its parent group.
				if (MessageBox.Show("Are you sure you want to delete item '" +
					mouseItem.Text + "' under group '" + mouseItem.Parent.Text + "'?",
					"Delete?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
				{
					// The item is removed from the selected group's Items collection, not from
					// mouseItem.Parent's.
					buttonBar1.SelectedGroup.Items.Remove(mouseItem);
					mouseItem = null;
				}
			}
		}

		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			// A click on a button's main part runs one fixed entry of its drop-down: New adds an
			// item, Clear clears the selected group's items, Xml saves and opens the XML, and
			// Properties opens the item window.
			if (e.Button == this.toolBarNew)
			{
				mnuContextToolbarNewItem_Click(sender, e);
			}
			if (e.Button == this.toolBarClear)
			{
				mnuContextToolbarClearItem_Click(sender, e);
			}
			if (e.Button == this.toolBarXml)
			{
				mnuContextToolbarXmlGet_Click(sender, e);
			}
			if (e.Button == this.toolBarProperties)
			{
				mnuContextItemProperties_Click(sender, e);
			}
		}

		private void mnuContextToolbarXmlGet_Click(object sender, System.EventArgs e)
		{
			// The path is gallaviobuttonbar.xml in the executable's folder. The bar's Xml document
			// is saved there and then opened with the desktop's program for XML files.
			string s = Path.GetDirectoryName(Application.ExecutablePath) + Path.DirectorySeparatorChar + "gallaviobuttonbar.xml";
			buttonBar1.Xml.Save(s);
			OpenWithShell(s);
		}

		private void mnuContextToolbarXmlSet_Click(object sender, System.EventArgs e)
		{
			// Reads the same file that the Get command writes. If that file does not exist, Load
			// throws and the message reaches Application_ThreadException.
			string s = Path.GetDirectoryName(Application.ExecutablePath) + Path.DirectorySeparatorChar + "gallaviobuttonbar.xml";
			XmlDocument x = new XmlDocument();
			// With no resolver, the load does not fetch DTDs or other external resources that the
			// file refers to.
			x.XmlResolver = null;
			x.Load(s);
			// Assigning the document replaces the bar's contents with what the file describes.
			buttonBar1.Xml = x;
		}

		private void mnuContextToolbarClearGroup_Click(object sender, System.EventArgs e)
		{
			// Removes every group, and with them all their items.
			buttonBar1.Groups.Clear();
		}

		private void mnuContextToolbarClearItem_Click(object sender, System.EventArgs e)
		{
			// Clears only the selected group's items. With no selected group nothing happens.
			if (buttonBar1.SelectedGroup != null)
			{
				buttonBar1.SelectedGroup.Items.Clear();
			}
		}

		private void mnuContextToolbarNewGroup_Click(object sender, System.EventArgs e)
		{
			try
			{
				// An exception from Add is shown in a message box and the handler returns
				// normally.
				buttonBar1.Groups.Add(new GallaVio.Windows.Controls.ButtonBar.Group("New Group added with C# example."));
			}
			catch (Exception ex)
			{
				MessageBox.Show("Exception while adding new Group: " + ex.Message, "Exception while adding Group",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void mnuContextToolbarNewItem_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The new item uses large image 6 and small image 10. With no selected group, Add
				// throws a NullReferenceException, which the catch shows.
				GallaVio.Windows.Controls.ButtonBar.Item i = new GallaVio.Windows.Controls.ButtonBar.Item("New item added with C# example.");
				i.LargeImageIndex = 6;
				i.SmallImageIndex = 10;
				buttonBar1.SelectedGroup.Items.Add(i);
			}
			catch (Exception ex)
			{
				MessageBox.Show("Exception while adding new Item: " + ex.Message, "Exception while adding Item",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void richTextBox1_LinkClicked(object sender, System.Windows.Forms.LinkClickedEventArgs e)
		{
			// The link text from the welcome page is handed to the desktop to open.
			OpenWithShell(e.LinkText);
		}

		/// <summary>
		/// Opens a file or link with the program the desktop associates with it. Process.Start
		/// goes through the shell on Windows; Mono on Linux does not hand it on, so xdg-open is
		/// asked there.
		/// </summary>
		private static void OpenWithShell(string target)
		{
			if (Environment.OSVersion.Platform == PlatformID.Unix)
			{
				// The target is quoted so that a path with spaces reaches xdg-open as a single
				// argument.
				Process.Start("xdg-open", "\"" + target + "\"");
			}
			else
			{
				Process.Start(new ProcessStartInfo(target));
			}
		}

		private void LogMsg(string message)
		{
			// New rows go in at the top with the time text, image 6, then the message as the
			// second column. EnsureVisible scrolls to the new row.
			ListViewItem i = listView1.Items.Insert(0, DateTime.Now.ToLongTimeString());
			i.ImageIndex = 6;
			i.SubItems.Add(message);
			i.EnsureVisible();
			// Trims the oldest rows from the bottom until 50 remain. With 51 rows, row 50, the
			// oldest, is removed once.
			if (listView1.Items.Count > 50)
			{
				do
				{
					listView1.Items.RemoveAt(50);
				}while(listView1.Items.Count > 50);
			}
		}

		private void propertyGrid1_PropertyValueChanged(object s, System.Windows.Forms.PropertyValueChangedEventArgs e)
		{
			// Property-grid edits to these five labels re-sync the Tools menu toggles. A Style
			// edit updates the style checks only when the Style submenu next opens.
			switch (e.ChangedItem.Label)
			{
				case "Style":
				case "ShowSingleGroup":
				case "ItemsMoveWithClick":
				case "ItemsRaiseWithHover":
				case "ItemsStayDownWithClick":
					SyncItemOptions();
					break;
			}
		}

		private void btnFlashSelectedGroup_Click(object sender, System.EventArgs e)
		{
			// The flash colours are set to a red-to-yellow vertical fill with black text on every
			// click, before the selected group, if there is one, is told to flash.
			buttonBar1.GroupFlashBackColor = Color.Red;
			buttonBar1.GroupFlashBackColorTo = Color.Yellow;
			buttonBar1.GroupFlashBackFillStyle = FillStyle.Vertical;
			buttonBar1.GroupFlashForeColor = Color.Black;
			if (buttonBar1.SelectedGroup != null)
			{
				buttonBar1.SelectedGroup.Flash();
			}
		}

		private void cmbColors_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// some pre-set "defaults" to make it easy to try out :o)
			// user interface hasn't been done using visual inheritance, so we
			// have to explicitly abandon any currently inherited colors and styles

			switch (cmbColors.SelectedIndex)
			{
				// Presets 0 and 1 reset every bar, scroll, group and item colour and fill style to
				// its default. Preset 1 then replaces the bar and group backgrounds with a
				// vertical fade toward ControlPaint.LightLight of the reset colour.
				case 0:
				case 1:
					buttonBar1.ResetBackColorTo();
					buttonBar1.ResetBackColor();
					buttonBar1.BackFillStyle = FillStyle.Inherit;
					buttonBar1.ResetDarkShadowColor();
					buttonBar1.ResetHighlightColor();
					buttonBar1.ResetShadowColor();
					buttonBar1.ResetScrollBackColorTo();
					buttonBar1.ResetScrollBackColor();
					buttonBar1.ResetScrollForeColor();
					buttonBar1.ScrollBackFillStyle = FillStyle.Inherit;
					buttonBar1.ResetGroupBackColorTo();
					buttonBar1.ResetGroupBackColor();
					buttonBar1.ResetGroupForeColor();
					buttonBar1.GroupBackFillStyle = FillStyle.Inherit;
					buttonBar1.ResetGroupDownBackColorTo();
					buttonBar1.ResetGroupDownBackColor();
					buttonBar1.ResetGroupDownBackFillStyle();
					buttonBar1.ResetGroupDownForeColor();
					buttonBar1.ResetGroupHoverBackColorTo();
					buttonBar1.ResetGroupHoverBackColor();
					buttonBar1.ResetGroupHoverBackFillStyle();
					buttonBar1.ResetGroupHoverForeColor();
					buttonBar1.ResetGroupFlashBackColorTo();
					buttonBar1.ResetGroupFlashBackColor();
					buttonBar1.ResetGroupFlashForeColor();
					buttonBar1.ResetGroupFlashBackFillStyle();
					buttonBar1.ResetItemBackColorTo();
					buttonBar1.ResetItemBackColor();
					buttonBar1.ResetItemForeColor();
					buttonBar1.ItemBackFillStyle = FillStyle.Inherit;
					buttonBar1.ResetItemDownBackColorTo();
					buttonBar1.ResetItemDownBackColor();
					buttonBar1.ResetItemDownForeColor();
					buttonBar1.ResetItemDownBackFillStyle();
					buttonBar1.ResetItemHoverBackColorTo();
					buttonBar1.ResetItemHoverBackColor();
					buttonBar1.ResetItemHoverForeColor();
					buttonBar1.ResetItemHoverBackFillStyle();
					buttonBar1.ResetItemHighlightColor();
					buttonBar1.ResetItemShadowColor();
					if (cmbColors.SelectedIndex == 1)
					{
						// faded
						buttonBar1.BackColorTo = ControlPaint.LightLight(buttonBar1.BackColor);
						buttonBar1.BackFillStyle = FillStyle.Vertical;
						buttonBar1.GroupBackColorTo = ControlPaint.LightLight(buttonBar1.GroupBackColor);
						buttonBar1.GroupBackFillStyle = FillStyle.Vertical;
					}
					break;
				// Presets 2 to 4 set only the bar, group and item background colours, their fills
				// and the group text colour. All other colours keep their current values, so
				// switching Reds to Blues overwrites the same set of properties.
				case 2:
					// reds
					buttonBar1.BackColor = Color.LightCoral;
					buttonBar1.BackColorTo = Color.White;
					buttonBar1.BackFillStyle = FillStyle.BackwardDiagonal;
					buttonBar1.GroupBackColor = Color.White;
					buttonBar1.GroupBackColorTo = Color.LightCoral;
					buttonBar1.GroupBackFillStyle = FillStyle.Horizontal;
					buttonBar1.GroupForeColor = Color.Black;
					buttonBar1.ItemBackColor = Color.Transparent;
					buttonBar1.ItemBackColorTo = Color.Firebrick;
					buttonBar1.ItemBackFillStyle = FillStyle.ForwardDiagonal;
					break;
				case 3:
					// blues
					buttonBar1.BackColor = Color.WhiteSmoke;
					buttonBar1.BackColorTo = Color.DodgerBlue;
					buttonBar1.BackFillStyle = FillStyle.ForwardDiagonal;
					buttonBar1.GroupBackColor = Color.White;
					buttonBar1.GroupBackColorTo = Color.DodgerBlue;
					buttonBar1.GroupBackFillStyle = FillStyle.Horizontal;
					buttonBar1.GroupForeColor = Color.Black;
					buttonBar1.ItemBackColor = Color.Transparent;
					buttonBar1.ItemBackColorTo = Color.DarkSlateBlue;
					buttonBar1.ItemBackFillStyle = FillStyle.ForwardDiagonal;
					break;
				case 4:
					// greens
					buttonBar1.BackColor = Color.White;
					buttonBar1.BackColorTo = Color.LightGreen;
					buttonBar1.BackFillStyle = FillStyle.ForwardDiagonal;
					buttonBar1.GroupBackColor = Color.PaleGreen;
					buttonBar1.GroupBackColorTo = Color.ForestGreen;
					buttonBar1.GroupBackFillStyle = FillStyle.Horizontal;
					buttonBar1.GroupForeColor = Color.White;
					buttonBar1.ItemBackColor = Color.Transparent;
					buttonBar1.ItemBackColorTo = Color.DarkSeaGreen;
					buttonBar1.ItemBackFillStyle = FillStyle.BackwardDiagonal;
					break;
			}
			// Refreshes the grid so that it shows the colours the preset just changed.
			propertyGrid1.Refresh();
		}

	}
}
