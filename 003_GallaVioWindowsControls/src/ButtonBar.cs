/*
 * Implements a Windows Forms control that stacks groups of items, keeps a whole-control
 * back-buffer bitmap and per-group cached images, and turns mouse input into group and item
 * events. HandleMouseAction is the main path: it hit-tests the pointer, updates hover and pressed
 * state, raises the matching events, plays optional sounds, repaints the touched group or item
 * into the cached images and copies the back buffer straight to the screen. Scroll arrows go
 * through the same method, plus a repeat timer built in the constructor that keeps scrolling while
 * the left button stays on an arrow. ClearCachedImages throws the cached bitmaps away and
 * invalidates so the next paint rebuilds them, and EnsureGroupSelected keeps one group selected.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Security.Permissions;
using Microsoft.Win32;

namespace GallaVio.Windows.Controls {
	[ToolboxItem(true), Designer(typeof(ButtonBar.ButtonBarDesigner)), DefaultProperty("Groups"), ToolboxBitmap(typeof(ButtonBar), "ToolboxBitmap.bmp"), DefaultEvent("ItemClick"), Description("GallaVio ButtonBar lets you easily build a modern user interface like those used across the Microsoft Office suite with native .NET code. The component will provide features such as enabling/disabling of specific items, complete control over style and colors and a collection based object model."), LicenseProvider(typeof(GallaVio.Windows.Controls.ButtonBar.ItemConnection))]
	public sealed partial class ButtonBar : System.Windows.Forms.Control {

		/// <summary>
		/// Names of the XML elements and attributes for a layout made of a root element, groups and
		/// items, and of the per-group and per-item properties stored on them.
		/// </summary>
		private const string RootElementName = "gallaviobuttonbar";
		private const string VersionAttributeName = "version";
		private const string GroupElementName = "group";
		private const string ItemElementName = "item";
		private const string BackgroundImageName = "backgroundImage";
		private const string BoldName = "bold";
		private const string EnabledName = "enabled";
		private const string BackColorName = "backColor";
		private const string BackColorToName = "backColorTo";
		private const string BackFillStyleName = "backFillStyle";
		private const string ForeColorName = "foreColor";
		private const string GroupSelectedName = "groupSelected";
		private const string ItemSelectedName = "itemSelected";
		private const string LargeImageIndexName = "largeImageIndex";
		private const string SmallImageIndexName = "smallImageIndex";
		private const string TagName = "tag";
		private const string TextName = "text";
		private const string ToolTipName = "toolTip";
		private const string ViewName = "view";
		private const string VisibleName = "visible";

		/// <summary>
		/// Flags for the winmm PlaySound call, OR'd together in HandleMouseAction: treat the string
		/// as a file name, play asynchronously, play no default sound if the file cannot be played,
		/// and do not wait if the sound device is busy.
		/// </summary>
		internal const int SoundAsync     = 1;
		internal const int SoundNoDefault = 2;
		internal const int SoundNoWait    = 0x2000;
		internal const int SoundFileName  = 0x20000;

		/// <summary>
		/// Created in the constructor with a back reference to this control; every hit test,
		/// selection check and hover update walks this collection.
		/// </summary>
		private GroupCollection groupCollection;
		private ImageList largeImageList;
		private ImageList smallImageList;
		private SyncToolTipEventHandler syncToolTipHandler;
		private GroupEventHandler groupClickHandler;
		private ItemEventHandler itemClickHandler;
		private GroupRenamedEventHandler groupRenamed;
		private GroupScrollEventHandler groupScrolled;
		private GroupMouseEventHandler groupMouseMove, groupMouseUp, groupMouseDown;
		private GroupDragEventHandler groupDragDrop, groupDragOver;
		private GroupDragStartEventHandler groupDragStart;
		private ItemRenamedEventHandler itemRenamed;
		private ItemMouseEventHandler itemMouseMove, itemMouseUp, itemMouseDown;
		private ItemDragEventHandler itemDragDrop, itemDragOver;
		private ItemDragStartEventHandler itemDragStart;

		/// <summary>
		/// ANSI entry point of the Windows PlaySound function; its boolean result is ignored by the
		/// callers, so a missing sound file does not affect selection.
		/// </summary>
		[DllImport("winmm", EntryPoint = "PlaySoundA")]
		internal static extern bool PlaySoundA(string sSound, IntPtr hMod, uint uFlags);

		#region Fields
		private int groupHeight = 0;
		/// <summary>
		/// Index of the selected group, or -1 for none; ClearCachedImages disposes the per-group
		/// bitmaps only while this is above -1.
		/// </summary>
		private int selectedGroupIndex = -1;
		/// <summary>
		/// Hover indexes from the previous mouse event; HandleMouseAction compares them with the
		/// new hit to decide whether old hover state must be cleared, and -1 means nothing is
		/// hovered.
		/// </summary>
		private int hoverGroupIndex = -1;
		private int hoverItemIndex = -1;
		private string currentToolTip = "";
		/// <summary>
		/// Client position of the last left-button press on a group or item, used as the origin of
		/// the 3-pixel drag threshold.
		/// </summary>
		private int mouseDownX = 0;
		private int mouseDownY = 0;
		private int insertionMarkY = 0;
		private Bitmap insertionMarkBackground = null;
		private int lastWidth = 0;
		private int lastHeight = 0;
		private bool needsRepaint = false;
		private bool suspendPaint = false;
		/// <summary>
		/// Image of the whole control; HandleMouseAction does nothing while it is null, and
		/// ClearCachedImages disposes it and sets it back to null.
		/// </summary>
		private Bitmap backBuffer = null;
		/// <summary>
		/// Vertical scroll offset of the selected group's items; FindHitObject adds it to map a
		/// client point into item coordinates.
		/// </summary>
		private int scrollBias = 0;
		private int firstVisibleIndex = -1;
		/// <summary>
		/// Hit areas of the scroll arrows, reset to Empty by ClearCachedImages so no arrow is hit
		/// until they are set again.
		/// </summary>
		private Rectangle upArrowBounds = Rectangle.Empty;
		private Rectangle downArrowBounds = Rectangle.Empty;
		/// <summary>
		/// Repeats scrolling while the left button is held on an arrow; started by a left press in
		/// HandleMouseAction and stopped by release or by its own tick once the pointer leaves both
		/// arrows.
		/// </summary>
		internal System.Windows.Forms.Timer scrollRepeatTimer = null;
		private ButtonBarDefaults defaults = null;
		private object editTarget = null;
		private License license = null;
		internal bool useThemes = false;
		internal int visibleItemCount = 2;
		internal int gapSize = 3;
		#region Background
		private Color backColor = Color.Empty;
		private Color backColorTo = Color.Empty;
		private FillStyle backFillStyle = FillStyle.Solid;
		private Color darkShadowColor = Color.Empty;
		private Color highlightColor = Color.Empty;
		private Color shadowColor = Color.Empty;
		#endregion
		#region Group
		private Color groupBackColor = Color.Empty;
		private Color groupBackColorTo = Color.Empty;
		private FillStyle groupBackFillStyle = FillStyle.Solid;
		private Color groupForeColor = Color.Empty;
		private Color groupDownBackColor = Color.Empty;
		private Color groupDownBackColorTo = Color.Empty;
		private FillStyle groupDownBackFillStyle = FillStyle.Solid;
		private Color groupDownForeColor = Color.Empty;
		private Color groupHoverBackColor = Color.Empty;
		private Color groupHoverBackColorTo = Color.Empty;
		private FillStyle groupHoverBackFillStyle = FillStyle.Solid;
		private Color groupHoverForeColor = Color.Empty;
		private Color groupFlashBackColor = Color.Empty;
		private Color groupFlashBackColorTo = Color.Empty;
		private FillStyle groupFlashBackFillStyle = FillStyle.Solid;
		private Color groupFlashForeColor = Color.Empty;
		#endregion
		#region Item
		private Color itemBackColor = Color.Empty;
		private Color itemBackColorTo = Color.Empty;
		private FillStyle itemBackFillStyle = FillStyle.Solid;
		#endregion
		#region Item Text and Down
		private Color itemForeColor = Color.Empty;
		private Color itemDownBackColor = Color.Empty;
		private Color itemDownBackColorTo = Color.Empty;
		private FillStyle itemDownBackFillStyle = FillStyle.Solid;
		#endregion
		#region Item Hover and Scroll
		private Color itemDownForeColor = Color.Empty;
		private Color itemHoverBackColor = Color.Empty;
		private Color itemHoverBackColorTo = Color.Empty;
		private FillStyle itemHoverBackFillStyle = FillStyle.Solid;
		private Color itemHoverForeColor = Color.Empty;
		private Color itemHighlightColor = Color.Empty;
		private Color itemShadowColor = Color.Empty;
		private Color scrollBackColor = Color.Empty;
		private Color scrollBackColorTo = Color.Empty;
		private Color scrollForeColor = Color.Empty;
		private FillStyle scrollBackFillStyle = FillStyle.Solid;
		#endregion
		#region Sound
		private bool playSounds = true;
		private string selectSoundPath = "";
		private string itemSelectSoundPath = "";
		#endregion
		#region Group View
		private ContextMenu	groupContextMenu = null;
		private Cursor groupCursor = Cursors.Hand;
		internal int groupFlashTime = 1000;
		internal Font groupFont = null;
		internal StringAlignment groupAlignment = StringAlignment.Center;
		internal StringAlignment groupLineAlignment = StringAlignment.Center;
		internal StringTrimming groupTrimming = StringTrimming.EllipsisCharacter;
		#endregion
		#region Item View
		private ContextMenu	itemContextMenu = null;
		private ButtonBarItemBorder itemBorderStyle = ButtonBarItemBorder.Image;
		private Cursor itemCursor = Cursors.Arrow;
		internal Font itemFont = null;
		private bool itemsMoveWithClick = false;
		private bool itemsRaiseWithHover = false;
		private bool keepItemSelection = false;
		internal StringAlignment largeItemAlignment = StringAlignment.Center;
		internal HorizontalAlignment largeItemImageAlignment = HorizontalAlignment.Center;
		internal StringTrimming largeItemTrimming = StringTrimming.EllipsisCharacter;
		internal int largeItemMaxLines = 2;
		private bool showSingleGroupHeader = true;
		internal StringAlignment smallItemAlignment = StringAlignment.Near;
		internal HorizontalAlignment smallItemImageAlignment = HorizontalAlignment.Left;
		internal StringTrimming smallItemTrimming = StringTrimming.None;
		internal int smallItemMaxLines = 1;
		private bool smoothSlide = true;
		#endregion
		#region Style
		private ButtonBarStyle barStyle = ButtonBarStyle.OutlookXP;
		private TextRenderingHint renderingHint = TextRenderingHint.SingleBitPerPixelGridFit;
		#endregion
		#endregion

		#region Initalization
		/// <summary>
		/// Creates the group collection before anything else, sets up size, docking and style,
		/// validates the license and builds the scroll repeat timer.
		/// </summary>
		public ButtonBar() {
			groupCollection = new GroupCollection(this);
			// Goes through the Style property rather than the barStyle field, so whatever that
			// setter applies is run once at construction.
			Style = ButtonBarStyle.OutlookXP;
			Width = 100;
			Height = 300;
			Dock = DockStyle.Left;
			SetStyle(ControlStyles.ResizeRedraw, true);
			// LicenseManager.Validate throws a LicenseException when no valid license is granted,
			// so construction fails at this point; the returned license is released in Dispose.
			license = LicenseManager.Validate(typeof(ButtonBar), this);
			scrollRepeatTimer = new System.Windows.Forms.Timer();
			scrollRepeatTimer.Interval = 250;
			// Each tick reads the live button state and converts the screen pointer position to
			// client coordinates, because the timer has no mouse event arguments of its own.
			scrollRepeatTimer.Tick += new EventHandler(delegate(object sender, EventArgs e) {
				MouseButtons _mouseButtons = MouseButtons;
				Point clientMousePoint = PointToClient(MousePosition);
				// The call below scrolls up while the pointer is on the up arrow, down otherwise.
				bool _inDownArrow = downArrowBounds.Contains(clientMousePoint.X, clientMousePoint.Y);
				bool _inUpArrow = upArrowBounds.Contains(clientMousePoint.X, clientMousePoint.Y);
				if (_inDownArrow || _inUpArrow) {
					if (_mouseButtons == MouseButtons.Left) {
						ScrollSelectedGroup(_inUpArrow);
						return;
					}
				} else {
					// Pointer has left both arrows, so repetition stops even if the button is
					// still held.
					scrollRepeatTimer.Enabled = false;
				}
				return;
			});
		}
		/// <summary>
		/// The license is released on both the disposing and the finalizer path, while the timer, a
		/// managed object, is disposed only when disposing is true.
		/// </summary>
		protected override void Dispose([Description("true to release both managed and unmanaged resources; false to release only unmanaged resources.")]  bool disposing) {
			if (license != null) {
				license.Dispose();
				license = null;
			}
			if (disposing)
				scrollRepeatTimer.Dispose();
			base.Dispose(disposing);
		}
		#endregion
		#region Event Handlers
		#region SyncToolTip
		/// <summary>
		/// Each event in these regions keeps its handlers in a private delegate field; the
		/// Synchronized attribute makes add and remove lock the control instance, and the fields
		/// are invoked directly by HandleMouseAction and SetToolTipText.
		/// </summary>
		[Description("Occurs when the control tool tip should be updated."), Category("Action")]public event SyncToolTipEventHandler SyncToolTip {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {syncToolTipHandler += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {syncToolTipHandler -= value;}
		}
		#endregion
		#region GroupClick
		[Description("Occurs when a group is clicked."), Category("Action")]public event GroupEventHandler GroupClick {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {groupClickHandler += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {groupClickHandler -= value;}
		}
		#endregion
		#region GroupRenamed
		[Description("Occurs when a group is renamed."), Category("Action")]public event GroupRenamedEventHandler GroupRenamed {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {groupRenamed += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {groupRenamed -= value;}
		}
		#endregion
		#region GroupScrolled
		[Description("Occurs when items are scrolled within a group."), Category("Action")]public event GroupScrollEventHandler GroupScrolled {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {groupScrolled += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {groupScrolled -= value;}
		}
		#endregion
		#region GroupMouseMove
		[Description("Occurs when the mouse moves over a group."), Category("Mouse")]public event GroupMouseEventHandler GroupMouseMove {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {groupMouseMove += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {groupMouseMove -= value;}
		}
		#endregion
		#region GroupMouseUp
		[Description("Occurs when the mouse button is released over a group."), Category("Mouse")]public event GroupMouseEventHandler GroupMouseUp {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {groupMouseUp += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {groupMouseUp -= value;}
		}
		#endregion
		#region GroupMouseDown
		[Description("Occurs when the mouse button is pressed over a group."), Category("Mouse")]public event GroupMouseEventHandler GroupMouseDown {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {groupMouseDown += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {groupMouseDown -= value;}
		}
		#endregion
		#region GroupDragDrop
		[Description("Occurs when a drag-and-drop operation is completed over a group."), Category("Drag Drop")]public event GroupDragEventHandler GroupDragDrop {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {groupDragDrop += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {groupDragDrop -= value;}
		}
		#endregion
		#region GroupDragOver
		[Description("Occurs when an object is dragged over a group."), Category("Drag Drop")]public event GroupDragEventHandler GroupDragOver {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {groupDragOver += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {groupDragOver -= value;}
		}
		#endregion
		#region GroupDragStart
		[Description("Occurs when the user begins dragging a group."), Category("Drag Drop")]public event GroupDragStartEventHandler GroupDragStart {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {groupDragStart += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {groupDragStart -= value;}
		}
		#endregion
		#region ItemClick
		[Description("Occurs when an item is clicked."), Category("Action")]public event ItemEventHandler ItemClick {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {itemClickHandler += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {itemClickHandler -= value;}
		}
		#endregion
		#region ItemRenamed
		[Description("Occurs when an item is renamed."), Category("Action")]public event ItemRenamedEventHandler ItemRenamed {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {itemRenamed += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {itemRenamed -= value;}
		}
		#endregion
		#region ItemMouseMove
		[Description("Occurs when the mouse moves over an item."), Category("Mouse")]public event ItemMouseEventHandler ItemMouseMove {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {itemMouseMove += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {itemMouseMove -= value;}
		}
		#endregion
		#region ItemMouseUp
		[Description("Occurs when the mouse button is released over an item."), Category("Mouse")]public event ItemMouseEventHandler ItemMouseUp {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {itemMouseUp += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {itemMouseUp -= value;}
		}
		#endregion
		#region ItemMouseDown
		[Description("Occurs when the mouse button is pressed over an item."), Category("Mouse")]public event ItemMouseEventHandler ItemMouseDown {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {itemMouseDown += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {itemMouseDown -= value;}
		}
		#endregion
		#region ItemDragDrop
		[Description("Occurs when a drag-and-drop operation is completed over an item."), Category("Drag Drop")]public event ItemDragEventHandler ItemDragDrop {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {itemDragDrop += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {itemDragDrop -= value;}
		}
		#endregion
		#region ItemDragOver
		[Description("Occurs when an object is dragged over an item."), Category("Drag Drop")]public event ItemDragEventHandler ItemDragOver {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {itemDragOver += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {itemDragOver -= value;}
		}
		#endregion
		#region ItemDragStart
		[Description("Occurs when the user begins dragging an Item."), Category("Drag Drop")]public event ItemDragStartEventHandler ItemDragStart {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				add {itemDragStart += value;}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
				remove {itemDragStart -= value;}
		}
		#endregion
		#endregion

		#region Method Calls
		/// <summary>
		/// Returns false at once when there are no groups; otherwise, if no group is selected,
		/// selects the first one, then reports whether the given group is now SelectedGroup.
		/// Example: three groups with none selected and group 0 passed in, group 0 gets selected
		/// and the result is true when SelectedGroup then returns it.
		/// </summary>
		internal bool EnsureGroupSelected(Group group) {
			if (groupCollection.Count == 0)
				return false;
			bool _groupSelected = false;
			foreach (Group _group in groupCollection) {
				if (_group != null && _group.Selected) {
					_groupSelected = true;
					break;
				}
			}
			if (!_groupSelected) {
				groupCollection[0].Selected = true;
			}
			if (SelectedGroup == group)
				return true;
			return false;
		}

		/// <summary>
		/// Drops cached bitmaps and schedules a repaint; clearOld also discards the back buffer and
		/// arrow bounds, and clearItems additionally discards every group's cached images. Nothing
		/// happens at all while painting is suspended.
		/// </summary>
		internal void ClearCachedImages(bool clearOld, bool clearItems) {
			if (suspendPaint)
				return;
			// The insertion mark background is always discarded, whatever the two flags say.
			if (insertionMarkBackground != null) {
				insertionMarkBackground.Dispose();
				insertionMarkBackground = null;
			}
			if (clearOld) {
				if (backBuffer != null)
					backBuffer.Dispose();
				// Per-group images are freed only while a group is selected and clearItems is
				// true; with clearOld alone the groups keep their bitmaps.
				if (selectedGroupIndex > -1) {
					if (clearItems) {
						foreach (Group _group in groupCollection) {
							if (_group.groupImage != null)
								_group.groupImage.Dispose();
							_group.groupImage = null;
							if (_group.cachedBitmap != null)
								_group.cachedBitmap.Dispose();
							_group.cachedBitmap = null;
						}
					}
				}
				backBuffer = null;
				downArrowBounds = Rectangle.Empty;
				upArrowBounds = Rectangle.Empty;
			}
			// Resets the pending-repaint flag before Invalidate, since the paint that follows
			// rebuilds what was cleared.
			needsRepaint = false;
			Invalidate();
		}

		/// <summary>
		/// Returns the Group or Item under a client point, or null. Headers are matched by their
		/// cached bounds; only the selected group's body, from its header bottom to the next
		/// group's top or to Height minus PrimaryDrawingDistance for the last group, is searched
		/// for items.
		/// </summary>
		private object FindHitObject(int x, int y, bool itemEditTest) {
			// The range check is inclusive, so x equal to Width or y equal to Height still passes
			// to the group loop.
			if (groupCollection.Count == 0 || x < 0 || x > Width || y < 0 || y > Height)
				return null;
			for (int i = 0; i < groupCollection.Count; i++) {
				Group _group = groupCollection[i];
				if (_group.cachedBounds.Contains(x, y)) {
					// A lone group whose header is hidden is not returned for its header area; the
					// point falls through to the body test.
					if (showSingleGroupHeader || groupCollection.Count > 1)
						return _group;
				}
				if (_group.selected) {
					int _nextGroupTop = 0;
					if (i + 1 < groupCollection.Count) {
						_nextGroupTop = groupCollection[i + 1].cachedBounds.Y;
					} else {
						_nextGroupTop = Height - defaults.PrimaryDrawingDistance;
					}
					// With a visible header, a point at or above the selected header's bottom that
					// did not hit the header itself ends the search and yields null.
					if ((showSingleGroupHeader || groupCollection.Count > 1) && y <= _group.cachedBounds.Bottom)
						break;
					if (y < _nextGroupTop) {
						// Converts to item coordinates. Example: scroll area at Y=40 with
						// scrollBias 60, a click at y=100 becomes 100 - (40 - 60) = 120.
						Rectangle _drawRect = GetScrollAreaBounds(false);
						x -= _drawRect.X;
						y -= _drawRect.Y - scrollBias;
						if (itemEditTest) {
							// For edit tests the horizontal position is replaced by the control's
							// centre, so only the vertical position decides which item row is hit.
							x = Width / 2;
						}
						foreach (Item _item in _group.items) {
							if (_item != null && _item.bounds.Contains(x, y)) {
								// The hotspot is relative to the item, so it is shifted by the
								// item's origin; a point inside the item but outside its hotspot
								// counts as the group, except for edit tests.
								Rectangle r = defaults.GetItemHotspot(_item);
								r.Offset(_item.bounds.X, _item.bounds.Y);
								if (itemEditTest) {
									return _item;
								}
								if (r.Contains(x, y)) {
									return _item;
								}
								return _group;
							}
						}
						// A body point that is on no item still belongs to the selected group.
						return _group;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Runs only once there are groups and a back buffer. Scroll arrows are tested first and
		/// take precedence over anything under them; then the hit group or item gets a new state,
		/// events are raised, the element is repainted, hover tracking is updated and the buffer is
		/// copied to the screen.
		/// </summary>
		internal void HandleMouseAction(MouseAction action, MouseEventArgs e) {
			if (groupCollection.Count > 0 && backBuffer != null) {
				bool _inDownArrow = downArrowBounds.Contains(e.X, e.Y);
				bool _inUpArrow = upArrowBounds.Contains(e.X, e.Y);
				object _objectHit = HitTest(e.X, e.Y);
				Group _hitGroup = null;
				Item _hitItem = null;
				int _newHover = -1;
				int _newHoverItem = -1;
				Graphics graphics = Graphics.FromImage(backBuffer);
				// A selection, or a handler, can dispose or replace the back buffer while this runs;
				// graphics is drawn on only while it still belongs to the current buffer.
				Bitmap _buffer = backBuffer;
				ItemState itemState = ItemState.None;
				// Over an arrow the tooltip is cleared; a left press or a left-dragged move
				// scrolls one step toward that arrow, the press also starts the repeat timer and a
				// left release stops it.
				if (_inDownArrow || _inUpArrow) {
					SetToolTipText("");
					if (e.Button == MouseButtons.Left) {
						if (action == MouseAction.Down || action == MouseAction.Move) {
							ScrollSelectedGroup(_inUpArrow);
							if (action == MouseAction.Down) {
								scrollRepeatTimer.Enabled = true;
							}
						}
					}
					if (e.Button == MouseButtons.Left && action == MouseAction.Up) {
						scrollRepeatTimer.Enabled = false;
					}
				} else {
					if (_objectHit is Group) {
						_hitGroup = (Group)_objectHit;
						// True when the point is in the selected group's body rather than on its
						// header; a hidden header of a single group is treated as body too, so it
						// shows no header hover.
						bool _inBody = !_hitGroup.cachedBounds.Contains(e.X, e.Y);
						if (!_inBody && !showSingleGroupHeader && groupCollection.Count == 1) {
							_inBody = true;
						}
						switch (action)
						{
						case MouseAction.Move:
							if (groupMouseMove != null)
								groupMouseMove(this, new GroupMouseEventArgs(_hitGroup, e));
							// Drag starts once a held button has moved more than 3 pixels on
							// either axis from the press point. Example: press at (10,50), move to
							// (10,54) gives 4 > 3. Without a GroupDragStart handler the move is
							// handled as a normal hover.
							if (!_inBody && e.Button != MouseButtons.None) { // Drag & Drop for groups
								if (Math.Abs(mouseDownX - e.X) > 3 || Math.Abs(mouseDownY - e.Y) > 3) {
									if (this.groupDragStart != null) {
										groupDragStart(this, new GroupDragStartEventArgs(_hitGroup, e.Button));
										graphics.Dispose();
										return;
									}
								}
							}
							// Skips repainting when nothing visible changed: no button and still
							// hovering the same header or body region, or a left drag over a group
							// already pressed. Returning here also leaves the hover indexes
							// untouched.
							if ((e.Button == MouseButtons.None && _hitGroup.state == ItemState.Hover && _hitGroup.hoverOnHeader != _inBody) || (e.Button == MouseButtons.Left && _hitGroup.state == ItemState.Pressed)) {
								graphics.Dispose();
								return;
							}
							_hitGroup.hoverOnHeader = !_inBody;
							itemState = ItemState.Hover;
							break;
						case MouseAction.Down:
							// Only a left press on a group not already pressed shows it pressed
							// and records the drag origin; any other press paints plain hover.
							if (e.Button == MouseButtons.Left && _hitGroup.state != ItemState.Pressed) {
								itemState = ItemState.Pressed;
								mouseDownX = e.X;
								mouseDownY = e.Y;
							} else {
								itemState = ItemState.Hover;
							}
							if (groupMouseDown != null)
								groupMouseDown(this, new GroupMouseEventArgs(_hitGroup, e));
							break;
						case MouseAction.Up:
							// Selection happens only for an enabled, unselected group released
							// with the left button on its header; the sound starts before Selected
							// is set, and GroupClick is raised after it.
							if (_hitGroup.Enabled && !_hitGroup.Selected && e.Button == MouseButtons.Left && !_inBody) {
								if (playSounds && selectSoundPath.Length > 0)
									PlaySoundA(selectSoundPath, IntPtr.Zero, SoundAsync | SoundNoDefault | SoundNoWait | SoundFileName);
								_hitGroup.Selected = true;
								if (groupClickHandler != null)
									groupClickHandler(this, new GroupEventArgs(_hitGroup));
							}
							if (groupMouseUp != null)
								groupMouseUp(this, new GroupMouseEventArgs(_hitGroup, e));
							if (e.Button == MouseButtons.Right && groupContextMenu != null)
								groupContextMenu.Show(this, new Point(e.X, e.Y));
							break;
						}
						// Disabled groups and body hits are painted in the normal state.
						if (!_hitGroup.Enabled || _inBody) {
							itemState = ItemState.None;
						}
						// A body hit clears _hitGroup, so no group is painted or recorded as
						// hovered and the tooltip is emptied.
						if (_inBody) {
							base.Cursor = Cursors.Default;
							_hitGroup = null;
						} else {
							// Paints only if the back buffer is still the one graphics was created
							// on, since the selection or handlers above may have replaced it.
							if (backBuffer == _buffer)
								PaintGroup(graphics, _hitGroup, _hitGroup.cachedBounds.Y, itemState, false);
							_newHover = groupCollection.IndexOf(_hitGroup);
							base.Cursor = groupCursor;
						}
						if (_hitGroup != null) {
							SetToolTipText(_hitGroup.toolTipText);
						} else {
							SetToolTipText("");
						}
					} else if (_objectHit is Item) {
						_hitItem = (Item)_objectHit;
						// Position in the parent's item list, stored as hoverItemIndex so the next
						// event can tell whether the pointer moved to another item.
						_newHoverItem = _hitItem.Parent.items.IndexOf(_hitItem);
						if (_hitItem.visible)
							_hitItem.mouseOver = true;
						switch (action)
						{
						case MouseAction.Move:
							if (itemMouseMove != null)
								itemMouseMove(this, new ItemMouseEventArgs(_hitItem, e));
							if (e.Button != MouseButtons.None) { // Drag & Drop for items
								if (Math.Abs(mouseDownX - e.X) > 3 || Math.Abs(mouseDownY - e.Y) > 3) {
									if (itemDragStart != null) {
										itemDragStart(this, new ItemDragStartEventArgs(_hitItem, e.Button));
										graphics.Dispose();
										return;
									}
								}
							}
							// Same early exit as for groups: no repaint while the item already
							// shows the state the pointer would give it.
							if ((e.Button == MouseButtons.None && _hitItem.state == ItemState.Hover) || (e.Button == MouseButtons.Left && _hitItem.state == ItemState.Pressed)) {
								graphics.Dispose();
								return;
							}
							itemState = ItemState.Hover;
							break;
						case MouseAction.Down:
							if (e.Button == MouseButtons.Left && _hitItem.state != ItemState.Pressed) {
								itemState = ItemState.Pressed;
								mouseDownX = e.X;
								mouseDownY = e.Y;
							} else {
								itemState = ItemState.Hover;
							}
							if (itemMouseDown != null)
								itemMouseDown(this, new ItemMouseEventArgs(_hitItem, e));
							break;
						case MouseAction.Up:
							if (_hitItem.Enabled && e.Button == MouseButtons.Left) {
								// With keepItemSelection set, clicking the already selected item
								// plays no sound and raises no ItemClick; without it every left
								// click on an enabled item selects it and raises ItemClick again.
								if (!keepItemSelection || (keepItemSelection && !_hitItem.Selected)) {
									if (playSounds && itemSelectSoundPath.Length > 0)
										PlaySoundA(itemSelectSoundPath, IntPtr.Zero, SoundAsync | SoundNoDefault | SoundNoWait | SoundFileName);
									_hitItem.Selected = true;
									if (itemClickHandler != null)
										itemClickHandler(this, new ItemEventArgs(_hitItem));
								}
							}
							if (itemMouseUp != null)
								itemMouseUp(this, new ItemMouseEventArgs(_hitItem, e));
							// After any release the item is shown hovered, since the pointer is
							// still over it.
							itemState = ItemState.Hover;
							if (e.Button == MouseButtons.Right && itemContextMenu != null)
								itemContextMenu.Show(this, new Point(e.X, e.Y));
							break;
						}
						if (!_hitItem.Enabled) {
							itemState = ItemState.None;
						}
						// The item is drawn into its parent's cached group image only when that
						// image exists; it is passed by reference so PaintItem can replace the
						// bitmap.
						if (_hitItem.Parent.groupImage != null) {
							PaintItem(_hitItem, _hitItem.bounds.Y, _hitItem.bounds.Width, itemState, false, ref _hitItem.Parent.groupImage, true);
						}
						base.Cursor = itemCursor;
						SetToolTipText(_hitItem.toolTipText);
					} else {
						base.Cursor = Cursors.Default;
					}
				}
				// Moving to another item, or off all items, clears the previous item's mouse-over
				// flag; the same is done for group hover below before the new indexes are stored.
				if (hoverItemIndex != _newHoverItem) {
					ResetItemMouseOver();
				}
				if (hoverGroupIndex != _newHover) {
					ClearGroupHover(false);
				}

				hoverGroupIndex = _newHover;
				hoverItemIndex = _newHoverItem;
				Group _selectedGroup = SelectedGroup;
				// Recomposes the selected group and frame into the buffer and draws it to the
				// screen immediately through CreateGraphics, instead of waiting for a paint
				// message, and only while the buffer is unchanged.
				if (_selectedGroup != null && _selectedGroup.groupImage != null && backBuffer == _buffer) {
					RenderGroup(_selectedGroup);
					DrawFrame(graphics);
					Graphics screen = CreateGraphics();
					screen.DrawImage(backBuffer, 0, 0);
					screen.Dispose();
				}
				graphics.Dispose();
			}
		}

		/// <summary>
		/// Raises SyncToolTip only when the text changes and a handler is attached. Example: moving
		/// within one item raises it once; with no handler currentToolTip is not updated, so
		/// attaching one later still gets the next text.
		/// </summary>
		internal void SetToolTipText(string toolTip) {
			if (currentToolTip == toolTip || syncToolTipHandler == null)
				return;
			currentToolTip = toolTip;
			syncToolTipHandler(this, new SyncToolTipEventArgs(currentToolTip));
		}
		#endregion
	}
}
