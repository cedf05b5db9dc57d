using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Xml.Serialization;
using System.Xml.XPath;
using GallaVio;
using GallaVio.Windows;

namespace GallaVio.Windows.Controls
{
	public sealed partial class ButtonBar : Control
	{
		/// <summary>
		/// Gets or sets the background fade-to color for groups when the mouse is held down on them.
		/// </summary>
		[DescriptionAttribute("Gets or sets the background fade-to color for groups when the mouse is held down on them.")]
		[CategoryAttribute("Appearance - Groups")]
		public Color GroupDownBackColorTo
		{
			get
			{
				return groupDownBackColorTo;
			}

			set
			{
				if (groupDownBackColorTo != value)
				{
					groupDownBackColorTo = value;

					// ClearCachedImages(true, false) is used for state colors, while
					// layout-affecting settings pass true, true. The meaning of each flag is
					// defined where that method is written.
					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupDownBackColorTo()
		{
			// This reset assigns the field directly instead of the property, so the cached images
			// are not cleared when it runs.
			groupDownBackColorTo = groupDownBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupDownBackColorTo()
		{
			return (groupDownBackColorTo != groupDownBackColor);
		}

		/// <summary>
		/// Gets or sets the background fill style for groups when the mouse is held down on them.
		/// </summary>
		[DescriptionAttribute("Gets or sets the background fill style for groups when the mouse is held down on them.")]
		[CategoryAttribute("Appearance - Groups")]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(FillStyleEditor), typeof(UITypeEditor))]
		public FillStyle GroupDownBackFillStyle
		{
			get
			{
				return groupDownBackFillStyle;
			}

			set
			{
				if (groupDownBackFillStyle != value)
				{
					groupDownBackFillStyle = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupDownBackFillStyle()
		{
			// The default here is not a constant. It follows the current GroupBackFillStyle, so a
			// down style that was never set changes whenever the base style does.
			GroupDownBackFillStyle = GroupBackFillStyle;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupDownBackFillStyle()
		{
			// This is serialized only when it differs from GroupBackFillStyle. Because of that,
			// the designer code has to set GroupBackFillStyle before this one, or a reload would
			// compare against the wrong base.
			return (GroupDownBackFillStyle != GroupBackFillStyle);
		}

		/// <summary>
		/// Gets or sets the foreground color for groups when the mouse is held down on them.
		/// </summary>
		[DescriptionAttribute("Gets or sets the foreground color for groups when the mouse is held down on them.")]
		[CategoryAttribute("Appearance - Groups")]
		public Color GroupDownForeColor
		{
			get
			{
				return groupDownForeColor;
			}

			set
			{
				if (groupDownForeColor != value)
				{
					groupDownForeColor = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupDownForeColor()
		{
			// The down fore color resets to the group default fore color, not to a down-specific
			// default.
			GroupDownForeColor = groupForeColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupDownForeColor()
		{
			return (groupDownForeColor != groupForeColor);
		}

		/// <summary>
		/// Gets or sets the background color for groups when the mouse is held over them.
		/// </summary>
		[DescriptionAttribute("Gets or sets the background color for groups when the mouse is held over them.")]
		[CategoryAttribute("Appearance - Groups")]
		public Color GroupHoverBackColor
		{
			get
			{
				return groupHoverBackColor;
			}

			set
			{
				if (groupHoverBackColor != value)
				{
					groupHoverBackColor = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupHoverBackColor()
		{
			// The hover color resets to the current group back color, so its default changes with
			// that color.
			GroupHoverBackColor = groupBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupHoverBackColor()
		{
			return (GroupHoverBackColor != groupBackColor);
		}

		/// <summary>
		/// Gets or sets the background fill style for groups when the mouse is held over them.
		/// </summary>
		[DescriptionAttribute("Gets or sets the background fill style for groups when the mouse is held over them.")]
		[CategoryAttribute("Appearance - Groups")]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(FillStyleEditor), typeof(UITypeEditor))]
		public FillStyle GroupHoverBackFillStyle
		{
			get
			{
				return groupHoverBackFillStyle;
			}

			set
			{
				if (groupHoverBackFillStyle != value)
				{
					groupHoverBackFillStyle = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupHoverBackFillStyle()
		{
			GroupHoverBackFillStyle = GroupBackFillStyle;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupHoverBackFillStyle()
		{
			return (GroupHoverBackFillStyle != GroupBackFillStyle);
		}

		[DescriptionAttribute("Gets or sets the background fade-to color for groups when the mouse is held over them.")]
		[CategoryAttribute("Appearance - Groups")]
		public Color GroupHoverBackColorTo
		{
			get
			{
				return groupHoverBackColorTo;
			}

			set
			{
				if (groupHoverBackColorTo != value)
				{
					groupHoverBackColorTo = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupHoverBackColorTo()
		{
			// This writes the field directly, so the cached images are not cleared. The default is
			// the current hover back color.
			groupHoverBackColorTo = groupHoverBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupHoverBackColorTo()
		{
			return (groupHoverBackColorTo != groupHoverBackColor);
		}

		/// <summary>
		/// Gets or sets the foreground color for groups when the mouse is held over them.
		/// </summary>
		[DescriptionAttribute("Gets or sets the foreground color for groups when the mouse is held over them.")]
		[CategoryAttribute("Appearance - Groups")]
		public Color GroupHoverForeColor
		{
			get
			{
				return groupHoverForeColor;
			}

			set
			{
				if (groupHoverForeColor != value)
				{
					groupHoverForeColor = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupHoverForeColor()
		{
			GroupHoverForeColor = groupForeColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupHoverForeColor()
		{
			return (groupHoverForeColor != groupForeColor);
		}

		/// <summary>
		/// Gets or sets the background color for groups while attacting user attention with Group.Flash().
		/// </summary>
		[DescriptionAttribute("Gets or sets the background color for groups while attacting user attention with Group.Flash().")]
		[CategoryAttribute("Appearance - Groups")]
		public Color GroupFlashBackColor
		{
			get
			{
				return groupFlashBackColor;
			}

			set
			{
				if (groupFlashBackColor != value)
				{
					groupFlashBackColor = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupFlashBackColor()
		{
			GroupFlashBackColor = groupBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupFlashBackColor()
		{
			return (GroupFlashBackColor != groupBackColor);
		}

		/// <summary>
		/// Gets or sets the background fill style for groups while attacting user attention with Group.Flash().
		/// </summary>
		[DescriptionAttribute("Gets or sets the background fill style for groups while attacting user attention with Group.Flash().")]
		[CategoryAttribute("Appearance - Groups")]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(FillStyleEditor), typeof(UITypeEditor))]
		public FillStyle GroupFlashBackFillStyle
		{
			get
			{
				return groupFlashBackFillStyle;
			}

			set
			{
				if (groupFlashBackFillStyle != value)
				{
					groupFlashBackFillStyle = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupFlashBackFillStyle()
		{
			GroupFlashBackFillStyle = GroupBackFillStyle;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupFlashBackFillStyle()
		{
			return (GroupFlashBackFillStyle != GroupBackFillStyle);
		}

		/// <summary>
		/// Gets or sets the background fade-to color for groups while attacting user attention with Group.Flash().
		/// </summary>
		[DescriptionAttribute("Gets or sets the background fade-to color for groups while attacting user attention with Group.Flash().")]
		[CategoryAttribute("Appearance - Groups")]
		public Color GroupFlashBackColorTo
		{
			get
			{
				return groupFlashBackColorTo;
			}

			set
			{
				if (groupFlashBackColorTo != value)
				{
					groupFlashBackColorTo = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupFlashBackColorTo()
		{
			// This writes the field directly, so no repaint is triggered. The default is the
			// current flash back color.
			groupFlashBackColorTo = groupFlashBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupFlashBackColorTo()
		{
			return (groupFlashBackColorTo != groupFlashBackColor);
		}

		/// <summary>
		/// Gets or sets the foreground color for groups while attacting user attention with Group.Flash().
		/// </summary>
		[DescriptionAttribute("Gets or sets the foreground color for groups while attacting user attention with Group.Flash().")]
		[CategoryAttribute("Appearance - Groups")]
		public Color GroupFlashForeColor
		{
			get
			{
				return groupFlashForeColor;
			}

			set
			{
				if (groupFlashForeColor != value)
				{
					groupFlashForeColor = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupFlashForeColor()
		{
			GroupFlashForeColor = groupForeColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupFlashForeColor()
		{
			return (groupFlashForeColor != groupForeColor);
		}

		/// <summary>
		/// Gets the current height of Groups.
		/// </summary>
		[DescriptionAttribute("Gets the current height of Groups.")]
		[Browsable(false)]
		public int GroupHeight
		{
			get
			{
				return groupHeight;
			}
		}

		/// <summary>
		/// Gets the collection of Group objects assigned to the buttonbar control.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[DescriptionAttribute("Gets the collection of Group objects assigned to the buttonbar control.")]
		[CategoryAttribute("Behavior")]
		public GroupCollection Groups
		{
			// This property has no setter. The designer serializes the collection's contents into
			// the existing instance.
			get
			{
				return groupCollection;
			}
		}

		/// <summary>
		/// Gets or sets the horizontal alignment of text for Groups.
		/// </summary>
		[DescriptionAttribute("Gets or sets the horizontal alignment of text for Groups.")]
		[CategoryAttribute("Appearance - Groups")]
		public StringAlignment GroupAlignment
		{
			get
			{
				return groupAlignment;
			}

			set
			{
				if (groupAlignment != value)
				{
					groupAlignment = value;

					// Alignment, trimming and font pass true for both flags, unlike the hover,
					// down and flash colors.
					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupAlignment()
		{
			GroupAlignment = defaults.GroupAlignment;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupAlignment()
		{
			return (groupAlignment != defaults.GroupAlignment);
		}

		/// <summary>
		/// Gets or sets the vertical alignment of text for Groups.
		/// </summary>
		[DefaultValueAttribute(typeof(StringAlignment), "Center")]
		[CategoryAttribute("Appearance - Groups")]
		[DescriptionAttribute("Gets or sets the vertical alignment of text for Groups.")]
		public StringAlignment GroupLineAlignment
		{
			get
			{
				return groupLineAlignment;
			}

			set
			{
				if (groupLineAlignment != value)
				{
					groupLineAlignment = value;

					ClearCachedImages(true, true);
				}
			}
		}

		/// <summary>
		/// Gets or sets the horizontal trimming of text for Groups.
		/// </summary>
		[CategoryAttribute("Appearance - Groups")]
		[DescriptionAttribute("Gets or sets the horizontal trimming of text for Groups.")]
		[DefaultValueAttribute(typeof(StringTrimming), "EllipsisCharacter")]
		public StringTrimming GroupTrimming
		{
			get
			{
				return groupTrimming;
			}

			set
			{
				if (groupTrimming != value)
				{
					groupTrimming = value;

					ClearCachedImages(true, true);
				}
			}
		}

		/// <summary>
		/// Gets or sets the font for Group header buttons.
		/// </summary>
		[CategoryAttribute("Appearance - Groups")]
		[DescriptionAttribute("Gets or sets the font for Group header buttons.")]
		public Font GroupFont
		{
			get
			{
				// When no group font is set, the control's own Font is used, so group headers
				// follow changes to Font.
				if (groupFont == null)
				{
					return base.Font;
				}

				return groupFont;
			}

			set
			{
				// This setter has no equality check, so every assignment, including the same font
				// again, clears the cached images. A null value reverts to the control Font
				// through the getter.
				groupFont = value;

				ClearCachedImages(true, true);
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupFont()
		{
			// This stores base.Font itself, so afterward the group font no longer follows later
			// changes to Font. ShouldSerializeGroupFont still reports false while the two are
			// equal.
			GroupFont = base.Font;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupFont()
		{
			// This compares the raw field, which may be null, through TextUtilities.FontsEqual
			// rather than the getter.
			return (!TextUtilities.FontsEqual(groupFont, base.Font));
		}

		/// <summary>
		/// Gets or sets the time (in MilliSeconds) between flashes when attracting user attention with Group.Flash().
		/// </summary>
		[CategoryAttribute("Appearance - Groups")]
		[DescriptionAttribute("Gets or sets the time (in MilliSeconds) between flashes when attracting user attention with Group.Flash().")]
		[DefaultValueAttribute(1000)]
		public int GroupFlashTime
		{
			get
			{
				return groupFlashTime;
			}

			set
			{
				if (groupFlashTime != value)
				{
					// Values below 1 throw. Setting the current value again skips the check and
					// returns early.
					if (value < 1)
					{
						throw new ArgumentOutOfRangeException("value", value, "The GroupFlashTime value cannot be less than 1ms.");
					}

					// A new flash interval does not clear the cached images, because it changes
					// only timing.
					groupFlashTime = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the background color of items.
		/// </summary>
		[CategoryAttribute("Appearance - Items")]
		[DescriptionAttribute("Gets or sets the background color of items.")]
		public Color ItemBackColor
		{
			get
			{
				return itemBackColor;
			}

			set
			{
				if (itemBackColor != value)
				{
					itemBackColor = value;

					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemBackColor()
		{
			ItemBackColor = defaults.ItemBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemBackColor()
		{
			return (itemBackColor != defaults.ItemBackColor);
		}

		/// <summary>
		/// Gets or sets the background fade-to color for items.
		/// </summary>
		[CategoryAttribute("Appearance - Items")]
		[DescriptionAttribute("Gets or sets the background fade-to color for items.")]
		public Color ItemBackColorTo
		{
			get
			{
				return itemBackColorTo;
			}

			set
			{
				if (itemBackColorTo != value)
				{
					// Before storing the new fade-to color, any down-state fade-to or hover
					// fade-to that still equals the old value is moved along with it, so settings
					// left at their inherited value keep tracking ItemBackColorTo. The old value
					// is compared first, so this must run before itemBackColorTo is overwritten.
					if (itemDownBackColorTo == itemBackColorTo)
					{
						itemDownBackColorTo = value;
					}

					if (itemHoverBackColorTo == itemBackColorTo)
					{
						itemHoverBackColorTo = value;
					}

					itemBackColorTo = value;

					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemBackColorTo()
		{
			ItemBackColorTo = itemBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemBackColorTo()
		{
			return (itemBackColorTo != itemBackColor);
		}

		/// <summary>
		/// Gets or sets the background fill style for items.
		/// </summary>
		[CategoryAttribute("Appearance - Items")]
		[DefaultValueAttribute(typeof(FillStyle), "Solid")]
		[DescriptionAttribute("Gets or sets the background fill style for items.")]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(FillStyleEditor), typeof(UITypeEditor))]
		public FillStyle ItemBackFillStyle
		{
			get
			{
				return itemBackFillStyle;
			}

			set
			{
				if (itemBackFillStyle != value)
				{
					// Down and hover fill styles that still match the old item fill style follow
					// the new one. They are compared against the old value, so this check has to
					// come before itemBackFillStyle is assigned.
					if (itemDownBackFillStyle == itemBackFillStyle)
					{
						itemDownBackFillStyle = value;
					}

					if (itemHoverBackFillStyle == itemBackFillStyle)
					{
						itemHoverBackFillStyle = value;
					}

					itemBackFillStyle = value;

					ClearCachedImages(true, true);
				}
			}
		}

		/// <summary>
		/// Gets or sets the default foreground color of item text.
		/// </summary>
		[DescriptionAttribute("Gets or sets the default foreground color of item text.")]
		[CategoryAttribute("Appearance - Items")]
		[RefreshProperties(RefreshProperties.All)]
		public Color ItemForeColor
		{
			get
			{
				return itemForeColor;
			}

			set
			{
				if (itemForeColor != value)
				{
					// The repaint flag is raised before the per-item pass, because item colors may
					// be rewritten even when no cached image depends on them.
					needsRepaint = true;

					// Each item whose ForeColor still equals the old default takes the new one, so
					// only items that were never given their own color change. Null groups and
					// null items are skipped. An item that happens to share the old color by
					// choice is also rewritten.
					foreach (Group g in groupCollection)
					{
						if (g != null)
						{
							foreach (Item i in g.items)
							{
								if ((i != null) && (i.ForeColor == itemForeColor))
								{
									i.ForeColor = value;
								}
							}
						}
					}

					// The down and hover text colors that still equal the old default follow the
					// new one. This comparison uses the old value, so it must come before
					// itemForeColor is replaced.
					if (itemDownForeColor == itemForeColor)
					{
						itemDownForeColor = value;
					}

					if (itemHoverForeColor == itemForeColor)
					{
						itemHoverForeColor = value;
					}

					itemForeColor = value;

					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemForeColor()
		{
			ItemForeColor = defaults.ItemForeColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemForeColor()
		{
			return (itemForeColor != defaults.ItemForeColor);
		}

		/// <summary>
		/// Gets or sets the background color of items when the mouse is held down.
		/// </summary>
		[DescriptionAttribute("Gets or sets the background color of items when the mouse is held down.")]
		[CategoryAttribute("Appearance - Items")]
		public Color ItemDownBackColor
		{
			get
			{
				return itemDownBackColor;
			}

			set
			{
				if (itemDownBackColor != value)
				{
					itemDownBackColor = value;

					// The cached images are cleared for this color only while keepItemSelection is
					// set. Otherwise the new value is stored without forcing a redraw.
					if (keepItemSelection)
					{
						ClearCachedImages(true, true);
					}
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemDownBackColor()
		{
			ItemDownBackColor = defaults.ItemDownBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemDownBackColor()
		{
			return (itemDownBackColor != defaults.ItemDownBackColor);
		}

		/// <summary>
		/// Gets or sets the background fade-to color for items when the mouse is held down on them.
		/// </summary>
		[CategoryAttribute("Appearance - Items")]
		[DescriptionAttribute("Gets or sets the background fade-to color for items when the mouse is held down on them.")]
		public Color ItemDownBackColorTo
		{
			get
			{
				return itemDownBackColorTo;
			}

			set
			{
				if (itemDownBackColorTo != value)
				{
					itemDownBackColorTo = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemDownBackColorTo()
		{
			// This reset writes the field directly and skips the setter, so it neither checks for
			// a change nor clears the cached images.
			itemDownBackColorTo = itemDownBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemDownBackColorTo()
		{
			return (itemDownBackColorTo != itemDownBackColor);
		}

		/// <summary>
		/// Gets or sets the background fill style for items when the mouse is held down on them.
		/// </summary>
		[DescriptionAttribute("Gets or sets the background fill style for items when the mouse is held down on them.")]
		[CategoryAttribute("Appearance - Items")]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(FillStyleEditor), typeof(UITypeEditor))]
		public FillStyle ItemDownBackFillStyle
		{
			get
			{
				return itemDownBackFillStyle;
			}

			set
			{
				if (itemDownBackFillStyle != value)
				{
					itemDownBackFillStyle = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemDownBackFillStyle()
		{
			ItemDownBackFillStyle = ItemBackFillStyle;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemDownBackFillStyle()
		{
			return (ItemDownBackFillStyle != ItemBackFillStyle);
		}

		/// <summary>
		/// Gets or sets the color of item text when the mouse is held down.
		/// </summary>
		[CategoryAttribute("Appearance - Items")]
		[DescriptionAttribute("Gets or sets the color of item text when the mouse is held down.")]
		public Color ItemDownForeColor
		{
			get
			{
				return itemDownForeColor;
			}

			set
			{
				if (itemDownForeColor != value)
				{
					itemDownForeColor = value;

					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemDownForeColor()
		{
			ItemDownForeColor = defaults.ItemDownForeColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemDownForeColor()
		{
			return (itemDownForeColor != defaults.ItemDownForeColor);
		}

		/// <summary>
		/// Gets or sets the background color of items when the mouse hovers over.
		/// </summary>
		[DescriptionAttribute("Gets or sets the background color of items when the mouse hovers over.")]
		[CategoryAttribute("Appearance - Items")]
		public Color ItemHoverBackColor
		{
			get
			{
				return itemHoverBackColor;
			}

			set
			{
				if (itemHoverBackColor != value)
				{
					itemHoverBackColor = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemHoverBackColor()
		{
			ItemHoverBackColor = defaults.ItemHoverBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemHoverBackColor()
		{
			return (itemHoverBackColor != defaults.ItemHoverBackColor);
		}

		/// <summary>
		/// Gets or sets the background fade-to color for items when the mouse is held Hover on them.
		/// </summary>
		[CategoryAttribute("Appearance - Items")]
		[DescriptionAttribute("Gets or sets the background fade-to color for items when the mouse is held Hover on them.")]
		public Color ItemHoverBackColorTo
		{
			get
			{
				return itemHoverBackColorTo;
			}

			set
			{
				if (itemHoverBackColorTo != value)
				{
					itemHoverBackColorTo = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemHoverBackColorTo()
		{
			itemHoverBackColorTo = itemHoverBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemHoverBackColorTo()
		{
			return (itemHoverBackColorTo != itemHoverBackColor);
		}

		/// <summary>
		/// Gets or sets the background fill style for items when the mouse is held Hover on them.
		/// </summary>
		[CategoryAttribute("Appearance - Items")]
		[DescriptionAttribute("Gets or sets the background fill style for items when the mouse is held Hover on them.")]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(FillStyleEditor), typeof(UITypeEditor))]
		public FillStyle ItemHoverBackFillStyle
		{
			get
			{
				return itemHoverBackFillStyle;
			}

			set
			{
				if (itemHoverBackFillStyle != value)
				{
					itemHoverBackFillStyle = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemHoverBackFillStyle()
		{
			ItemHoverBackFillStyle = ItemBackFillStyle;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemHoverBackFillStyle()
		{
			return (ItemHoverBackFillStyle != ItemBackFillStyle);
		}

		/// <summary>
		/// Gets or sets the color of item text when the mouse hovers over.
		/// </summary>
		[DescriptionAttribute("Gets or sets the color of item text when the mouse hovers over.")]
		[CategoryAttribute("Appearance - Items")]
		public Color ItemHoverForeColor
		{
			get
			{
				return itemHoverForeColor;
			}

			set
			{
				if (itemHoverForeColor != value)
				{
					itemHoverForeColor = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemHoverForeColor()
		{
			ItemHoverForeColor = defaults.ItemHoverForeColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemHoverForeColor()
		{
			return (itemHoverForeColor != defaults.ItemHoverForeColor);
		}

		/// <summary>
		/// Gets or sets the highlight color for item borders.
		/// </summary>
		[DescriptionAttribute("Gets or sets the highlight color for item borders.")]
		[CategoryAttribute("Appearance - Items")]
		public Color ItemHighlightColor
		{
			get
			{
				return itemHighlightColor;
			}

			set
			{
				if (itemHighlightColor != value)
				{
					itemHighlightColor = value;

					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemHighlightColor()
		{
			ItemHighlightColor = defaults.ItemHighlightColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemHighlightColor()
		{
			return (itemHighlightColor != defaults.ItemHighlightColor);
		}

		/// <summary>
		/// Gets or sets the shadow color for item borders.
		/// </summary>
		[CategoryAttribute("Appearance - Items")]
		[DescriptionAttribute("Gets or sets the shadow color for item borders.")]
		public Color ItemShadowColor
		{
			get
			{
				return itemShadowColor;
			}

			set
			{
				if (itemShadowColor != value)
				{
					itemShadowColor = value;

					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetItemShadowColor()
		{
			ItemShadowColor = defaults.ItemShadowColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeItemShadowColor()
		{
			return (itemShadowColor != defaults.ItemShadowColor);
		}

		/// <summary>
		/// Gets or sets the default background fade-to color for Group item areas.
		/// </summary>
		[CategoryAttribute("Appearance")]
		[DescriptionAttribute("Gets or sets the default background fade-to color for Group item areas.")]
		[RefreshProperties(RefreshProperties.All)]
		public Color BackColorTo
		{
			get
			{
				return backColorTo;
			}

			set
			{
				if (backColorTo != value)
				{
					backColorTo = value;

					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetBackColorTo()
		{
			// This writes the field directly, so no repaint is triggered. The default here is
			// backColor, not a separate fade-to default.
			backColorTo = backColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeBackColorTo()
		{
			// This is serialized only when it differs from backColor.
			return (backColorTo != backColor);
		}

		/// <summary>
		/// Gets or sets the default background background fill style for Group item areas.
		/// </summary>
		[CategoryAttribute("Appearance")]
		[DescriptionAttribute("Gets or sets the default background background fill style for Group item areas.")]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(FillStyleEditor), typeof(UITypeEditor))]
		[DefaultValueAttribute(typeof(FillStyle), "Solid")]
		public FillStyle BackFillStyle
		{
			get
			{
				return backFillStyle;
			}

			set
			{
				if (backFillStyle != value)
				{
					backFillStyle = value;

					ClearCachedImages(true, true);
				}
			}
		}

		/// <summary>
		/// Gets or sets the color of dark shadow lines.
		/// </summary>
		[CategoryAttribute("Appearance")]
		[DescriptionAttribute("Gets or sets the color of dark shadow lines.")]
		public Color DarkShadowColor
		{
			get
			{
				return darkShadowColor;
			}

			set
			{
				if (darkShadowColor != value)
				{
					darkShadowColor = value;

					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetDarkShadowColor()
		{
			DarkShadowColor = defaults.DarkShadowColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeDarkShadowColor()
		{
			return (darkShadowColor != defaults.DarkShadowColor);
		}

		/// <summary>
		/// Gets or sets the color of highlight lines.
		/// </summary>
		[DescriptionAttribute("Gets or sets the color of highlight lines.")]
		[CategoryAttribute("Appearance")]
		public Color HighlightColor
		{
			get
			{
				return highlightColor;
			}

			set
			{
				if (highlightColor != value)
				{
					highlightColor = value;

					ClearCachedImages(true, true);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetHighlightColor()
		{
			HighlightColor = defaults.HighlightColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeHighlightColor()
		{
			return (highlightColor != defaults.HighlightColor);
		}

		/// <summary>
		/// Gets or sets the background color for scroll buttons.
		/// </summary>
		[DescriptionAttribute("Gets or sets the background color for scroll buttons.")]
		[CategoryAttribute("Appearance")]
		[RefreshPropertiesAttribute(RefreshProperties.All)]
		public Color ScrollBackColor
		{
			get
			{
				return scrollBackColor;
			}

			set
			{
				if (scrollBackColor != value)
				{
					// A scroll fade-to color that still equals the old scroll color follows the
					// new one. This must run before scrollBackColor is overwritten, or
					// the comparison would always fail.
					if (scrollBackColorTo == scrollBackColor)
					{
						scrollBackColorTo = value;
					}

					scrollBackColor = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetScrollBackColor()
		{
			// This writes the field directly and skips the setter. The fade-to color that was
			// tracking the old value is not carried along, and the cached images are not cleared.
			scrollBackColor = groupBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeScrollBackColor()
		{
			return (scrollBackColor != groupBackColor);
		}

		/// <summary>
		/// Gets or sets the background fade-to color for scroll buttons.
		/// </summary>
		[RefreshProperties(RefreshProperties.All)]
		[CategoryAttribute("Appearance")]
		[DescriptionAttribute("Gets or sets the background fade-to color for scroll buttons.")]
		public Color ScrollBackColorTo
		{
			get
			{
				return scrollBackColorTo;
			}

			set
			{
				if (scrollBackColorTo != value)
				{
					scrollBackColorTo = value;

					ClearCachedImages(true, false);
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetScrollBackColorTo()
		{
			// This writes the field directly, so the cached images are not cleared.
			scrollBackColorTo = scrollBackColor;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeScrollBackColorTo()
		{
			return (scrollBackColorTo != scrollBackColor);
		}
	}
}
