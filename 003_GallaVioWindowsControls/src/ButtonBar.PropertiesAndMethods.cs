using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Text;
using System.Windows.Forms.Design;
using System.Reflection;
using System.Diagnostics;
using System.Windows.Forms;
using System.IO;
using System.Collections;
using System.Xml;

namespace GallaVio.Windows.Controls
{
	#region ButtonBar control class
	public sealed partial class ButtonBar : Control
	{
		#region Properties
		/// <summary>
		/// Gets or sets the background color for scroll buttons.
		/// </summary>
		[DefaultValue(typeof(FillStyle), "Solid"), CategoryAttribute("Appearance"), DescriptionAttribute("Gets or sets the background color for scroll buttons.")]
		[EditorAttribute(typeof(FillStyleEditor), typeof(UITypeEditor)), RefreshProperties(RefreshProperties.All)]
		public FillStyle ScrollBackFillStyle
		{
			get{return scrollBackFillStyle;}
			set{if (scrollBackFillStyle != value) {scrollBackFillStyle = value; ClearCachedImages(true, false);}}
		}

		/// <summary>
		/// Gets or sets the foreground color for scroll buttons.
		/// </summary>
		[Category("Appearance"), DescriptionAttribute("Gets or sets the foreground color for scroll buttons.")]
		[RefreshProperties(RefreshProperties.All)]
		public Color ScrollForeColor
		{
			get{return scrollForeColor;}
			set{ if (scrollForeColor != value) {scrollForeColor = value; ClearCachedImages(true, false);}}
		}

		/// <summary>
		/// Resets the ScrollForeColor property to its default values.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetScrollForeColor()
		{
			scrollForeColor = groupForeColor;
		}

		/// <summary>
		/// Returns true if the ScrollForeColor property has been changed from its default values.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeScrollForeColor()
		{
			return (scrollForeColor != groupForeColor);
		}

		/// <summary>
		/// Gets or sets the color of shadow lines.
		/// </summary>
		[Category("Appearance"), DescriptionAttribute("Gets or sets the color of shadow lines.")]
		public Color ShadowColor
		{
			get{return shadowColor;}
			set{if (shadowColor != value) {shadowColor = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetShadowColor()
		{
			ShadowColor = defaults.ShadowColor;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeShadowColor()
		{
			return (shadowColor != defaults.ShadowColor);
		}

		/// <summary>
		/// Gets or sets the collection of large images available to the buttonbar item controls.
		/// </summary>
		[Category("Behavior"), DescriptionAttribute("Gets or sets the collection of large images available to the buttonbar item controls.")]
		public ImageList LargeImageList
		{
			get{return largeImageList;}
			set{if (largeImageList != value) {largeImageList = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Gets or sets the collection of small images available to the buttonbar item controls.
		/// </summary>
		[Category("Behavior"), DescriptionAttribute("Gets or sets the collection of small images available to the buttonbar item controls.")]
		public ImageList SmallImageList
		{
			get{return smallImageList;}
			set{if (smallImageList != value) {smallImageList = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the control should make sounds when groups or items are clicked.
		/// </summary>
		[Category("Behavior"), DefaultValue(true), DescriptionAttribute("Gets or sets a value indicating whether the control should make sounds when groups or items are clicked.")]
		public bool PlaySounds
		{
			get{return playSounds;}
			set{playSounds = value;}
		}

		/// <summary>
		/// Gets or sets the name of a WAV file to play when a group is clicked.
		/// </summary>
		[Category("Behavior"), DefaultValue(""), DescriptionAttribute("Gets or sets the name of a WAV file to play when a group is clicked."), EditorAttribute(typeof(SoundFileEditor), typeof(UITypeEditor))]
		public string GroupClickSound
		{
			get{return selectSoundPath;}
			set 
			{
				// File.Exists is false for a missing file and for a null or empty path, so any
				// such value is stored as an empty string rather than kept.
				if (File.Exists(value))
				{
					selectSoundPath = value;
					if (playSounds)
					{
						PlaySoundA(string.Empty, IntPtr.Zero, SoundNoWait);
					}
				}
				else
				{
					selectSoundPath = string.Empty;
				}
			}
		}

		/// <summary>
		/// Gets or sets the name of a WAV file to play when an item is clicked.
		/// </summary>
		[Category("Behavior"), DefaultValue(""), DescriptionAttribute("Gets or sets the name of a WAV file to play when an item is clicked."), EditorAttribute(typeof(SoundFileEditor), typeof(UITypeEditor))]
		public string ItemClickSound
		{
			get{return itemSelectSoundPath;}
			set
			{
				// A path that does not lead to an existing file is stored as an empty string, so
				// the getter never returns null.
				if (File.Exists(value))
				{
					itemSelectSoundPath = value;
					if (playSounds)
					{
						PlaySoundA(string.Empty, IntPtr.Zero, SoundNoWait);
					}
				}
				else
				{
					itemSelectSoundPath = string.Empty;
				}
			}
		}

		/// <summary>
		/// Gets or sets the currently selected Group.
		/// </summary>
		[Category("Behavior"), DescriptionAttribute("Gets or sets the currently selected Group."), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Group SelectedGroup
		{
			get
			{
				// Null is returned both when there are no groups and when the stored index is
				// outside the collection, for example -1 before anything is selected.
				if (groupCollection.Count > 0)
				{
					if (selectedGroupIndex > -1 && selectedGroupIndex < groupCollection.Count)
						return groupCollection[selectedGroupIndex];
					else
						return null;
				}
				else
				{
					return null;
				}
			}
			set
			{
				// With no groups there is nothing to select, so the value is ignored rather than
				// stored.
				if (groupCollection.Count == 0)
					return;

				int newgroup = -1;
				int oldpos = -1;

				try
				{
					newgroup = groupCollection.IndexOf(value);
				}
				catch (Exception exc)
				{
					throw exc;
				}

				// Setting the group that is already selected does nothing, so scroll positions are
				// kept. A group outside the collection, or null, is ignored like an empty bar.
				if (selectedGroupIndex != newgroup && newgroup != -1)
				{
					try
					{
						// The index is updated before the isSelected flags, so code reacting to a
						// flag change already sees the new selected index.
						needsRepaint = true;
						oldpos = selectedGroupIndex;
						selectedGroupIndex = newgroup;
						
						if (!groupCollection[selectedGroupIndex].selected)
							groupCollection[selectedGroupIndex].selected = true;

						// Every group goes back to scroll position 0, and every group other than
						// the new one loses its isSelected flag, so at most one group is ever
						// flagged.
						foreach (Group g in groupCollection)
						{
							if (g != null)
							{
								g.scrollPosition = 0;
								if (g.selected && g != value) g.selected = false;
							}
						}
						// A selected group is always made visible, because a hidden group cannot
						// be shown as selected.
						if (!value.Visible)
							value.Visible = true;
					}
					finally
					{
						// SlideToGroup is in the finally block so the move from the old index to the
						// new one still runs when a step above throws.
						SlideToGroup(newgroup, oldpos);
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the current group. This property is only used by the VS.NET designer to persist the currently selected group.
		/// </summary>
		[Category("Behavior"), DefaultValue(-1), DescriptionAttribute("Gets or sets the current group. This property is only used by the VS.NET designer to persist the currently selected group."), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public int GroupSelected
		{
			get{return selectedGroupIndex;}
			set
			{
				// With no groups there is nothing to select, so the value is ignored.
				if (selectedGroupIndex != value && groupCollection.Count > 0)
				{
					// Out-of-range indexes fall back to the first group, so a stale designer value
					// or XML value still selects something. With three groups, 5 or -2 both become
					// 0.
					if (value < 0 || value > groupCollection.Count - 1)
						value = 0;

					try
					{
						needsRepaint = true;
						Group g = groupCollection[value];
						if (!g.selected)
							g.selected = true;
						selectedGroupIndex = value;
						// Every other group loses its isSelected flag, so only the group at the
						// new index stays selected.
						foreach (Group g2 in groupCollection)
							if (g != null && g2.selected && g2 != g) g2.selected = false;
						if (!g.Visible)
							g.Visible = true;
					}
					finally
					{
						// An exception while clearing cached images is swallowed so that it cannot
						// cancel a selection that has already been made.
						try
						{
							ClearCachedImages(true, false);
						}
						catch {}
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the shortcut menu associated with groups.
		/// </summary>
		[Category("Behavior"), DescriptionAttribute("Gets or sets the shortcut menu associated with groups.")]
		public ContextMenu GroupContextMenu
		{
			get{return groupContextMenu;}
			set{groupContextMenu = value;}
		}

		/// <summary>
		/// Gets or sets the cursor that is displayed when the mouse pointer is over a group.
		/// </summary>
		[Category("Appearance - Groups"), DescriptionAttribute("Gets or sets the cursor that is displayed when the mouse pointer is over a group.")]
		public Cursor GroupCursor
		{
			get{return groupCursor;}
			// If the mouse is already over a group, the new cursor is applied at once instead of
			// waiting for the next mouse move.
			set{groupCursor = value; if (hoverGroupIndex > -1) this.Cursor = groupCursor;}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupCursor()
		{
			groupCursor = defaults.GroupCursor;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupCursor()
		{
			return (groupCursor != defaults.GroupCursor);
		}

		/// <summary>
		/// Gets or sets the border style for items.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the border style for items.")]
		public ButtonBarItemBorder ItemBorder
		{
			get{return itemBorderStyle;}
			set{itemBorderStyle = value; ClearCachedImages(true, true);}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemBorder()
		{
			itemBorderStyle = defaults.ItemBorder;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemBorder()
		{
			return (itemBorderStyle != defaults.ItemBorder);
		}

		/// <summary>
		/// Gets or sets the shortcut menu associated with items.
		/// </summary>
		[Category("Behavior"), DescriptionAttribute("Gets or sets the shortcut menu associated with items.")]
		public ContextMenu ItemContextMenu
		{
			get{return itemContextMenu;}
			set{itemContextMenu = value;}
		}

		/// <summary>
		/// Gets or sets the cursor that is displayed when the mouse pointer is over an item.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the cursor that is displayed when the mouse pointer is over an item.")]
		public Cursor ItemCursor
		{
			get{return itemCursor;}
			// If the mouse is already over an item, the new cursor is applied at once.
			set{itemCursor = value; if (hoverItemIndex > -1) this.Cursor = itemCursor;}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemCursor()
		{
			itemCursor = defaults.ItemCursor;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemCursor()
		{
			return (itemCursor != defaults.ItemCursor);
		}

		/// <summary>
		/// Gets or sets the font for Items.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the font for Items.")]
		public Font ItemFont
		{
			// With no item font set, items follow the control's Font, and that font also changes
			// when the control's font changes.
			get{if (itemFont == null) return Font; else return itemFont;}
			set{itemFont = value; ClearCachedImages(true, true);}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemFont()
		{
			ItemFont = Font;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemFont()
		{
			// The item font is saved by the designer only when it differs from the control's Font.
			return (!TextUtilities.FontsEqual(itemFont, Font));
		}

		/// <summary>
		/// Gets or sets a value indicating whether holding the mouse down on items forces them to move diagonally down and to the right as a button would.
		/// </summary>
		[Category("Behavior"), DescriptionAttribute("Gets or sets a value indicating whether holding the mouse down on items forces them to move diagonally down and to the right as a button would.")]
		public bool ItemsMoveWithClick
		{
			get{return itemsMoveWithClick;}
			set{itemsMoveWithClick = value;}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemsMoveWithClick()
		{
			itemsMoveWithClick = defaults.ItemsMoveWithClick;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemsMoveWithClick()
		{
			return (itemsMoveWithClick != defaults.ItemsMoveWithClick);
		}

		/// <summary>
		/// Gets or sets a value indicating whether item images raise when the mouse hovers over.
		/// </summary>
		[Category("Behavior"), DescriptionAttribute("Gets or sets a value indicating whether item images raise when the mouse hovers over.")]
		public bool ItemsRaiseWithHover
		{
			get{return itemsRaiseWithHover;}
			set{if (itemsRaiseWithHover != value) {itemsRaiseWithHover = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemsRaiseWithHover()
		{
			itemsRaiseWithHover = defaults.ItemsRaiseWithHover;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemsRaiseWithHover()
		{
			return (itemsRaiseWithHover != defaults.ItemsRaiseWithHover);
		}

		/// <summary>
		/// Gets or sets a value indicating whether clicking an item makes it stay in a 'checked' state until a different item is clicked.
		/// </summary>
		[Category("Behavior"), DescriptionAttribute("Gets or sets a value indicating whether clicking an item makes it stay in a 'checked' state until a different item is clicked.")]
		public bool ItemsStayDownWithClick
		{
			get{return keepItemSelection;}
			set{if (keepItemSelection != value) {keepItemSelection = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemsStayDownWithClick()
		{
			keepItemSelection = defaults.ItemsStayDownWithClick;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemsStayDownWithClick()
		{
			return (keepItemSelection != defaults.ItemsStayDownWithClick);
		}

		/// <summary>
		/// Gets or sets the horizontal alignment of text for Items in Large Icons view.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the horizontal alignment of text for Items in Large Icons view.")]
		public StringAlignment LargeItemAlignment
		{
			get{return largeItemAlignment;}
			set{if (largeItemAlignment != value) {largeItemAlignment = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetLargeItemAlignment()
		{
			LargeItemAlignment = defaults.LargeItemTextAlignment;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeLargeItemAlignment()
		{
			return (largeItemAlignment != defaults.LargeItemTextAlignment);
		}

		/// <summary>
		/// Gets or sets the horizontal alignment of images for Items in Large Icons view.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the horizontal alignment of images for Items in Large Icons view.")]
		public HorizontalAlignment LargeItemImageAlignment
		{
			get{return largeItemImageAlignment;}
			set{if (largeItemImageAlignment != value) {largeItemImageAlignment = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetLargeItemImageAlignment()
		{
			LargeItemImageAlignment = defaults.LargeItemImageAlignment;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeLargeItemImageAlignment()
		{
			return (largeItemImageAlignment != defaults.LargeItemImageAlignment);
		}

		/// <summary>
		/// Gets or sets the horizontal trimming of text for Items in Large Icons view.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the horizontal trimming of text for Items in Large Icons view.")]
		public StringTrimming LargeItemTrimming
		{
			get{return largeItemTrimming;}
			set{if (largeItemTrimming != value) {largeItemTrimming = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetLargeItemTrimming()
		{
			LargeItemTrimming = defaults.LargeItemTextTrimming;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeLargeItemTrimming()
		{
			return (largeItemTrimming != defaults.LargeItemTextTrimming);
		}

		/// <summary>
		/// Gets or sets the maximum number of horizontal lines of text in Large Icons view. Setting to 0 means no text, -1 means no limit on lines.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the maximum number of horizontal lines of text in Large Icons view. Setting to 0 means no text, -1 means no limit on lines.")]
		public int LargeItemMaxLines
		{
			get{return largeItemMaxLines;}
			set 
			{
				if (largeItemMaxLines != value)
				{
					// -1 means no limit and 0 means no text, so anything below -1 is rejected. The
					// check runs only when the value changes.
					if (value < -1)
					{
						throw new ArgumentOutOfRangeException("value", value, "LargeItemMaxLines must be at least -1");
					}
					largeItemMaxLines = value; 
					ClearCachedImages(true, true);
				}
			}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetLargeItemMaxLines()
		{
			LargeItemMaxLines = defaults.LargeItemTextMaxLines;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeLargeItemMaxLines()
		{
			return (largeItemMaxLines != defaults.LargeItemTextMaxLines);
		}

		/// <summary>
		/// Gets or sets the horizontal alignment of text for Items in Small Icons view.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the horizontal alignment of text for Items in Small Icons view.")]
		public StringAlignment SmallItemAlignment
		{
			get{return smallItemAlignment;}
			set{if (smallItemAlignment != value) {smallItemAlignment = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetSmallItemAlignment()
		{
			SmallItemAlignment = defaults.SmallItemTextAlignment;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeSmallItemAlignment()
		{
			return (smallItemAlignment != defaults.SmallItemTextAlignment);
		}

		/// <summary>
		/// Gets or sets the horizontal alignment of images for Items in Small Icons view.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the horizontal alignment of images for Items in Small Icons view.")]
		public HorizontalAlignment SmallItemImageAlignment
		{
			get{return smallItemImageAlignment;}
			set{if (smallItemImageAlignment != value) {smallItemImageAlignment = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetSmallItemImageAlignment()
		{
			SmallItemImageAlignment = defaults.SmallItemImageAlignment;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeSmallItemImageAlignment()
		{
			return (smallItemImageAlignment != defaults.SmallItemImageAlignment);
		}

		/// <summary>
		/// Gets or sets the horizontal trimming of text for Items in Small Icons view.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the horizontal trimming of text for Items in Small Icons view.")]
		public StringTrimming SmallItemTrimming
		{
			get{return smallItemTrimming;}
			set{if (smallItemTrimming != value) {smallItemTrimming = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetSmallItemTrimming()
		{
			SmallItemTrimming = defaults.SmallItemTextTrimming;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeSmallItemTrimming()
		{
			return (smallItemTrimming != defaults.SmallItemTextTrimming);
		}

		/// <summary>
		/// Gets or sets the maximum number of horizontal lines of text in Small Icons view. Setting to 0 means no text, -1 means no limit on lines.
		/// </summary>
		[Category("Appearance - Items"), DescriptionAttribute("Gets or sets the maximum number of horizontal lines of text in Small Icons view. Setting to 0 means no text, -1 means no limit on lines.")]
		public int SmallItemMaxLines
		{
			get{return smallItemMaxLines;}
			set
			{
				if (smallItemMaxLines != value)
				{
					// The same rule applies as for large icons: -1 means no limit, 0 means no
					// text, and anything below -1 throws.
					if (value < -1)
					{
						throw new ArgumentOutOfRangeException("value", value, "SmallItemMaxLines must be at least -1");
					}
					smallItemMaxLines = value; 
					ClearCachedImages(true, true);
				}
			}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetSmallItemMaxLines()
		{
			SmallItemMaxLines = defaults.SmallItemTextMaxLines;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeSmallItemMaxLines()
		{
			return (smallItemMaxLines != defaults.SmallItemTextMaxLines);
		}

		/// <summary>
		/// Gets or sets a value indicating whether the control shows a single group. Setting this to false will hide single groups, giving the appearence used in Microsoft® Project™ or Office™ file dialogs.
		/// </summary>
		[Category("Behavior"), DescriptionAttribute("Gets or sets a value indicating whether the control shows a single group. Setting this to false will hide single groups, giving the appearence used in Microsoft® Project™ or Office™ file dialogs.")]
		public bool ShowSingleGroup
		{
			get{return showSingleGroupHeader;}
			// The cached images are cleared only when there is exactly one group, because the
			// setting has no visible effect with more than one group.
			set{if (showSingleGroupHeader != value) {showSingleGroupHeader = value; if (groupCollection.Count == 1) ClearCachedImages(true, false);}}
		}

		/// <summary>
		/// Function to give the designer something to call as its default reset action
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetShowSingleGroup()
		{
			ShowSingleGroup = defaults.ShowSingleGroup;
		}

		/// <summary>
		/// Function to give the designer something to call as its default serialize state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeShowSingleGroup()
		{
			return (showSingleGroupHeader != defaults.ShowSingleGroup);
		}

		/// <summary>
		/// Gets or sets a value indicating whether groups and items slide smoothly when the selection changes.
		/// </summary>
		[Category("Behavior"), DefaultValue(true), DescriptionAttribute("Gets or sets a value indicating whether groups and items slide smoothly when the selection changes.")]
		public bool SmoothSlide
		{
			get{return smoothSlide;}
			set{smoothSlide = value;}
		}

		/// <summary>
		/// Gets or sets a value indicating the visual style for the buttonbar, also setting default colors when custom values have not been chosen.
		/// </summary>
		[Category("Appearance"), DescriptionAttribute("Gets or sets a value indicating the visual style for the buttonbar, also setting default colors when custom values have not been chosen."), DefaultValue(ButtonBarStyle.OutlookXP), EditorAttribute(typeof(ButtonBarStyleEditor), typeof(UITypeEditor)), RefreshProperties(RefreshProperties.All)]
		public ButtonBarStyle Style
		{
			get{return barStyle;}
			set 
			{
				// Unknown enum values are rejected before any state changes, so a bad value leaves
				// the current style and defaults untouched.
				if (!Enum.IsDefined(typeof(ButtonBarStyle), value))
					throw new InvalidEnumArgumentException("value", (int)value, typeof(ButtonBarStyle));
				defaults = null;
			
				// The new defaults must exist before CopyStyleDefaults runs, and barStyle still
				// holds the old style at that point so the copy can tell which colours were still
				// on the old style's defaults.
				defaults = new ButtonBarDefaults(value);
				needsRepaint = true;
				// Painting is held off while many appearance properties change at once, so no
				// frame is drawn with half the old style and half the new.
				suspendPaint = true;
				defaults.CopyStyleDefaults(this, barStyle);
				barStyle = value;
				suspendPaint = false;
				// Scrolling starts again from the top because item sizes can change with the
				// style.
				firstVisibleIndex = 0;
				scrollBias = 0;
				ClearCachedImages(true, true);
			}
		}

		/// <summary>
		/// Gets or sets the rendering mode for text in the control.
		/// </summary>
		[Category("Appearance"), DefaultValue(typeof(TextRenderingHint), "SingleBitPerPixelGridFit"), DescriptionAttribute("Gets or sets the rendering mode for text in the control.")]
		public TextRenderingHint TextRenderingHint
		{
			get{return renderingHint;}
			set{if (renderingHint != value) {renderingHint = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Gets or sets a value indicating whether groups and items are drawn using the current Windows XP theme (if available).
		/// </summary>
		[Category("Appearance"), DefaultValue(false), DescriptionAttribute("Gets or sets a value indicating whether groups and items are drawn using the current Windows XP theme (if available).")]
		public bool UseThemes
		{
			get{return useThemes;}
			set{if (useThemes != value) {useThemes = value; ClearCachedImages(true, true);}}
		}

		/// <summary>
		/// Gets whether the component is activated to allow more than 2 groups and 6 items (read only).
		/// </summary>
		[Browsable(false), DescriptionAttribute("Gets whether the component is activated to allow more than 2 groups and 6 items (read only).")]
		public bool IsFullVersion{get{return false;}}

		/// <summary>
		/// Gets the component version number.
		/// </summary>
		[Browsable(false), DescriptionAttribute("Gets the component version number.")]
		public Version Version
		{
			get
			{
				// The version comes from the file version of the assembly holding this control,
				// with only the major, minor and build parts kept.
				FileVersionInfo myFileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
				return new Version(myFileVersionInfo.FileMajorPart, myFileVersionInfo.FileMinorPart, myFileVersionInfo.FileBuildPart);
			}
		}

		/// <summary>
		/// Gets or sets XML serialization of the control contents.
		/// </summary>
		[Bindable(true), Browsable(false), DescriptionAttribute("Gets or sets XML serialization of the control contents."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public XmlDocument Xml
		{
			get
			{
				XmlDocument doc = new XmlDocument();
				// The XML declaration is added first so that it comes before the root element.
				doc.AppendChild(doc.CreateProcessingInstruction("xml", "version=\"1.0\""));
				XmlElement xml = doc.CreateElement("gallaviobuttonbar");
				xml.SetAttribute("version", Version.ToString());
				// The selected index is stored as an attribute so that loading can restore it
				// after the groups are rebuilt.
				xml.SetAttribute("groupSelected", this.selectedGroupIndex.ToString());
				doc.AppendChild(xml);
				// Each group writes its own document, and only the group element under its root is
				// copied in, so the saved file has one root with the groups as children.
				foreach (Group g in groupCollection)
				{
					if (g != null)
						xml.AppendChild(doc.ImportNode(g.Xml.DocumentElement.FirstChild, true));
				}
				return doc;
			}
			set 
			{
				// A version string needs at least a major and minor part, so a missing version
				// attribute makes the Version constructor throw before any group is removed.
				Version minVersion = new Version("1.0.0");
				Version xmlVersion = new Version(GetAttributeOrDefault(value.DocumentElement, "version", ""));
				if (xmlVersion < minVersion)
					throw new Exception("Unexpected Xml version attribute \"" + xmlVersion + "\" - expecting at least \"" + minVersion.ToString() + "\"");
				// Existing groups are dropped only after the version check has passed, so content
				// from the wrong version leaves the control unchanged.
				groupCollection.Clear();
				XmlDocument xdoc = new XmlDocument();
				XmlElement xml = xdoc.CreateElement("gallaviobuttonbar");
				// The temporary document's root carries this control's version, so each group
				// reads its XML as coming from the current version.
				xml.SetAttribute("version", this.Version.ToString());
				xdoc.AppendChild(xml);
				foreach (XmlElement n in value.DocumentElement.SelectNodes("group"))
				{
					if (n.Name == "group")
					{
						// Each group element is copied into the temporary document by itself and
						// removed again after the group has read it, so every new group sees only
						// its own element.
						XmlElement nn = (XmlElement)xdoc.ImportNode(n, true); 
						xml.AppendChild(nn);
						Group g = new Group();
						// Adding assigns the parent before the group reads its XML, so the group can
						// use the owner's settings while loading. It is added first, because adding
						// the first group selects it and a disabled group refuses selection.
						groupCollection.Add(g);
						g.Xml = xdoc;
						xdoc.DocumentElement.RemoveChild(nn);
					}
				}
				// The selection is restored only after all groups are loaded, because
				// GroupSelected checks the index against the group count. A missing attribute
				// selects the first group.
				this.GroupSelected = Convert.ToInt32(GetAttributeOrDefault(value.DocumentElement, "groupSelected", "0"));
			}
		}
		#endregion

		#region Methods
		/// <summary>
		/// Displays copyright and version information for the component.
		/// </summary>
		[DescriptionAttribute("Displays copyright and version information for the component.")]
		public void About()
		{
			frmAbout f = new frmAbout("buttonbar.net");
			f.ShowDialog();
			f.Dispose();
		}

		/// <summary>
		/// Gets the first visible item within the control.
		/// </summary>
		[DescriptionAttribute("Gets the first visible item within the control.")]
		public ButtonBar.Item GetFirstVisible()
		{
			// Any failure, such as no selected group or a first visible index past the end of the
			// item list, gives null instead of an exception.
			try
			{
				return this.SelectedGroup.items[firstVisibleIndex];
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Attempts to get the nearest item above or below the coordinate given.
		/// </summary>
		[DescriptionAttribute("Attempts to get the nearest item above or below the coordinate given.")]
		public ButtonBar.Item GetNearestItem([DescriptionAttribute("The mouse Y coordinate to start searching from.")]int y, [DescriptionAttribute("Whether to search below or above the y coordinate.")]bool searchBelow)
		{
			// Probes run down the horizontal centre of the control, in 10-pixel steps from y
			// toward the edge of the scroll area. With y = 100 and a bottom edge of 135, the
			// points tested are 100, 110, 120 and 130.
			int x = this.Width/2;
			int boundary = 0;
			Rectangle r = GetScrollAreaBounds(false);

			if (this.SelectedGroup == null || this.SelectedGroup.items.Count == 0)
				return null;

			if (searchBelow)
			{
				boundary = r.Bottom;
				for (int ypos = y; ypos < boundary; ypos += 10)
				{
					// A hit that is not an item, such as a group header, is stepped over. A point
					// that hits nothing ends the search with null, because there are no further
					// items past an empty spot.
					object ret = FindHitObject(x, ypos, false);
					if (ret != null)
					{
						if (ret is Item)
						{
							return (Item)ret;
						}
					}
					else
					{
						return null;
					}
				}
			}
			else
			{
				boundary = r.Top;
				// Searching above stops before the top edge of the scroll area itself, just as the
				// downward search stops before the bottom edge.
				for (int ypos = y; ypos > boundary; ypos -= 10)
				{
					object ret = FindHitObject(x, ypos, false);
					if (ret != null)
					{
						if (ret is Item)
						{
							return (Item)ret;
						}
					}
					else
					{
						return null;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Gets the group or item at the specified location within the control.
		/// </summary>
		[DescriptionAttribute("Gets the group or item at the specified location within the control.")]
		public object HitTest([DescriptionAttribute("The mouse coordinates.")]Point point)
		{
			return HitTest(point.X, point.Y);
		}

		/// <summary>
		/// Gets the group or item at the specified location within the control.
		/// </summary>
		[DescriptionAttribute("Gets the group or item at the specified location within the control.")]
		public object HitTest([DescriptionAttribute("The mouse X coordinate.")]int x, [DescriptionAttribute("The mouse Y coordinate.")]int y)
		{
			return FindHitObject(x, y, false);
		}
		#endregion

		#region Events
		/// <summary>
		/// Arguments for the SyncToolTip events.
		/// </summary>
		[DescriptionAttribute("Arguments for the SyncToolTip events.")]
		public class SyncToolTipEventArgs : EventArgs
		{
			/// <summary>
			/// Tooltip for the control.
			/// </summary>
			[DescriptionAttribute("The tooltip for the control.")]
			public string ToolTip;

			/// <summary>
			/// Creates a new instance of the object.
			/// </summary>
			public SyncToolTipEventArgs(string toolTip)
			{
				ToolTip = toolTip;
			}
		}

		/// <summary>
		/// Arguments for simple Group events.
		/// </summary>
		[DescriptionAttribute("Arguments for simple Group events.")]
		public partial class GroupEventArgs : System.EventArgs
		{
			public Group Group { get; private set; }

			/// <summary>
			/// Creates a new instance of the object.
			/// </summary>
			public GroupEventArgs(Group group)
			{
				this.Group = group;
			}
		}

		/// <summary>
		/// Arguments for simple Item events.
		/// </summary>
		[DescriptionAttribute("Arguments for simple Item events.")]
		public partial class ItemEventArgs : System.EventArgs
		{
			public Item Item { get; private set; }

			/// <summary>
			/// Creates a new instance of the object.
			/// </summary>
			public ItemEventArgs(Item item)
			{
				this.Item = item;
			}
		}
		#endregion

		#region Inner classes
		/// <summary>
		/// GroupCollection is a collection of groups.
		/// </summary>
		[DescriptionAttribute("GroupCollection is a collection of groups.")]
		public partial class GroupCollection : IList, ICollection, IEnumerable
		{
			private ButtonBar owner;
			private ArrayList groups = new ArrayList(2);
			private bool isAddingRange = false;

			internal GroupCollection(ButtonBar owner)
			{
				this.owner = owner;
			}

			/// <summary>
			/// Adds a collection of groups to this group collection.
			/// </summary>
			[DescriptionAttribute("Adds a collection of groups to this group collection.")]
			public virtual void AddRange([DescriptionAttribute("The array of groups to add.")]Group[] groups)
			{
				if (groups == null) throw new ArgumentNullException("groups");
				// The flag marks that a batch of groups is being added, so per-group work can be
				// left until the batch is complete.
				this.isAddingRange = true;
				for (int i = 0; i < groups.Length; i++)
				{
					// Null entries in the array are skipped rather than added.
					if (groups[i] != null)
						this.Add(groups[i]);
				}
				this.isAddingRange = false;
				// Selection and the image cache are refreshed once, after the whole range has been
				// added, rather than once for each group.
				this.owner.EnsureGroupSelected(null);
				owner.ClearCachedImages(true, true);
			}
		}
		#endregion
	}
	#endregion
}
