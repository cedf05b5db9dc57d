/*
 * Supplies per-style default appearance and behaviour values for the button bar, plus the
 * design-time helpers that edit it. ButtonBarDefaults maps its current Style to colours, cursors,
 * border kind, click and hover behaviour, text layout settings and spacing distances. Each value
 * comes from a switch over the five ButtonBarStyle cases, and any other value throws.
 * CopyStyleDefaults carries these values into a ButtonBar when its style changes. It replaces only
 * the settings that still hold the old style's default or an Empty colour, then adjusts each
 * group's view to what the new style supports. ButtonBarStyleEditor paints a bitmap preview of a
 * style in the property grid, ButtonBarDesigner offers Add Group and Add Item verbs, and
 * GroupConverter states which targets a Group converts to.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;
using System.Windows.Forms.Design;
using System.Drawing.Design;
using System.Reflection;

namespace GallaVio.Windows.Controls
{
	public sealed partial class ButtonBar : System.Windows.Forms.Control
	{
		#region Style Class
		internal partial class ButtonBarDefaults
		{
			/// <summary>
			/// Background for the bar itself: Outlook and Office use the darker ControlDark, and
			/// the other three styles use plain Control. Like every getter in this class, a Style
			/// outside the five listed cases, such as an integer cast to the enum, throws a plain
			/// Exception instead of falling back to some default.
			/// </summary>
			internal System.Drawing.Color BackColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.SystemColors.Control;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.SystemColors.ControlDark;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.SystemColors.Control;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.SystemColors.Control;
							case(ButtonBarStyle.Office):
							return System.Drawing.SystemColors.ControlDark;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// ControlDarkDark in all five styles. A style switch therefore leaves a user's value
			/// untouched and only fills this colour in when it was Empty.
			/// </summary>
			internal System.Drawing.Color DarkShadowColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.SystemColors.ControlDarkDark;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.SystemColors.ControlDarkDark;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.SystemColors.ControlDarkDark;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.SystemColors.ControlDarkDark;
							case(ButtonBarStyle.Office):
							return System.Drawing.SystemColors.ControlDarkDark;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// ControlDark in all five styles, so switching style never moves a value that was set
			/// by hand.
			/// </summary>
			internal System.Drawing.Color ShadowColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.SystemColors.ControlDark;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.SystemColors.ControlDark;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.SystemColors.ControlDark;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.SystemColors.ControlDark;
							case(ButtonBarStyle.Office):
							return System.Drawing.SystemColors.ControlDark;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// ControlLightLight in all five styles.
			/// </summary>
			internal System.Drawing.Color HighlightColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.SystemColors.ControlLightLight;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.SystemColors.ControlLightLight;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.SystemColors.ControlLightLight;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.SystemColors.ControlLightLight;
							case(ButtonBarStyle.Office):
							return System.Drawing.SystemColors.ControlLightLight;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			// Group
			internal System.Drawing.Color GroupBackColor
				{
					// The single source for every group background in CopyStyleDefaults. The
					// plain, hover and down back colours and their "To" partners are all compared
					// against this one value and reset to it, so they all start out equal.
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.SystemColors.Control;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.SystemColors.Control;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.SystemColors.Control;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.SystemColors.Control;
							case(ButtonBarStyle.Office):
							return System.Drawing.SystemColors.Control;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			internal System.Drawing.Color GroupForeColor
				{
					// Feeds groupForeColor, groupDownForeColor and groupHoverForeColor in
					// CopyStyleDefaults, which is why all three share one default. It is
					// ControlText in every style.
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.SystemColors.ControlText;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.SystemColors.ControlText;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.SystemColors.ControlText;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.SystemColors.ControlText;
							case(ButtonBarStyle.Office):
							return System.Drawing.SystemColors.ControlText;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Hand over group headers in every style except VisualStudio, which keeps the Arrow.
			/// </summary>
			internal System.Windows.Forms.Cursor GroupCursor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Windows.Forms.Cursors.Hand;
							case(ButtonBarStyle.Outlook):
							return System.Windows.Forms.Cursors.Hand;
							case(ButtonBarStyle.VisualStudio):
							return System.Windows.Forms.Cursors.Arrow;
							case(ButtonBarStyle.OfficeXP):
							return System.Windows.Forms.Cursors.Hand;
							case(ButtonBarStyle.Office):
							return System.Windows.Forms.Cursors.Hand;
							default:
							throw new Exception("GroupCursor not set for style '" + Style.ToString() + "'");
						}
					}
				}

			// Item
			internal System.Drawing.Color ItemBackColor
				{
					// Transparent in every style, so the default never changes on a style switch.
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.Color.Transparent;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.Color.Transparent;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.Color.Transparent;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.Color.Transparent;
							case(ButtonBarStyle.Office):
							return System.Drawing.Color.Transparent;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Window for Outlook and Office, the two styles whose BackColor is ControlDark;
			/// ControlText for the rest. ItemDownForeColor and ItemHoverForeColor both return this
			/// value, so changing it here changes all three.
			/// </summary>
			internal System.Drawing.Color ItemForeColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.SystemColors.ControlText;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.SystemColors.Window;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.SystemColors.ControlText;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.SystemColors.ControlText;
							case(ButtonBarStyle.Office):
							return System.Drawing.SystemColors.Window;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// The two XP styles fill a pressed item with Highlight lightened once by
			/// ControlPaint.LightLight. The other three styles leave it Transparent.
			/// </summary>
			internal System.Drawing.Color ItemDownBackColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Windows.Forms.ControlPaint.LightLight(System.Drawing.SystemColors.Highlight);
							case(ButtonBarStyle.Outlook):
								return System.Drawing.Color.Transparent;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.Color.Transparent;
							case(ButtonBarStyle.OfficeXP):
							return System.Windows.Forms.ControlPaint.LightLight(System.Drawing.SystemColors.Highlight);
							case(ButtonBarStyle.Office):
							return System.Drawing.Color.Transparent;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Returns ItemForeColor in every style. For Outlook this traces to
			/// SystemColors.Window, and for OutlookXP to ControlText.
			/// </summary>
			internal System.Drawing.Color ItemDownForeColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return ItemForeColor;
							case(ButtonBarStyle.Outlook):
							return ItemForeColor;
							case(ButtonBarStyle.VisualStudio):
							return ItemForeColor;
							case(ButtonBarStyle.OfficeXP):
							return ItemForeColor;
							case(ButtonBarStyle.Office):
							return ItemForeColor;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// The two XP styles apply LightLight twice to Highlight, so the hover fill is paler
			/// than the once-lightened pressed fill from ItemDownBackColor. The other three styles
			/// are Transparent.
			/// </summary>
			internal System.Drawing.Color ItemHoverBackColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Windows.Forms.ControlPaint.LightLight(System.Windows.Forms.ControlPaint.LightLight(System.Drawing.SystemColors.Highlight));
							case(ButtonBarStyle.Outlook):
							return System.Drawing.Color.Transparent;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.Color.Transparent;
							case(ButtonBarStyle.OfficeXP):
							return System.Windows.Forms.ControlPaint.LightLight(System.Windows.Forms.ControlPaint.LightLight(System.Drawing.SystemColors.Highlight));
							case(ButtonBarStyle.Office):
							return System.Drawing.Color.Transparent;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Returns ItemForeColor in every style, the same as ItemDownForeColor.
			/// </summary>
			internal System.Drawing.Color ItemHoverForeColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return ItemForeColor;
							case(ButtonBarStyle.Outlook):
							return ItemForeColor;
							case(ButtonBarStyle.VisualStudio):
							return ItemForeColor;
							case(ButtonBarStyle.OfficeXP):
							return ItemForeColor;
							case(ButtonBarStyle.Office):
							return ItemForeColor;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Highlight for the two XP styles, Control for Outlook and Office, and
			/// ControlLightLight for VisualStudio.
			/// </summary>
			internal System.Drawing.Color ItemHighlightColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.SystemColors.Highlight;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.SystemColors.Control;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.SystemColors.ControlLightLight;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.SystemColors.Highlight;
							case(ButtonBarStyle.Office):
							return System.Drawing.SystemColors.Control;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Highlight for the two XP styles, which makes it equal to ItemHighlightColor there.
			/// Outlook and Office use ControlDarkDark, and VisualStudio uses ControlDark.
			/// </summary>
			internal System.Drawing.Color ItemShadowColor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.SystemColors.Highlight;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.SystemColors.ControlDarkDark;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.SystemColors.ControlDark;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.SystemColors.Highlight;
							case(ButtonBarStyle.Office):
							return System.Drawing.SystemColors.ControlDarkDark;
							default:
							throw new Exception("Color not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Image for the two Outlook styles and Full for VisualStudio, OfficeXP and Office.
			/// CopyStyleDefaults stores it in the itemBorderStyle field.
			/// </summary>
			internal ButtonBarItemBorder ItemBorder
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return ButtonBarItemBorder.Image;
							case(ButtonBarStyle.Outlook):
							return ButtonBarItemBorder.Image;
							case(ButtonBarStyle.VisualStudio):
							return ButtonBarItemBorder.Full;
							case(ButtonBarStyle.OfficeXP):
							return ButtonBarItemBorder.Full;
							case(ButtonBarStyle.Office):
							return ButtonBarItemBorder.Full;
							default:
							throw new Exception("ItemBorder not set for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// Arrow in all five styles.
			/// </summary>
			internal System.Windows.Forms.Cursor ItemCursor
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Windows.Forms.Cursors.Arrow;
							case(ButtonBarStyle.Outlook):
							return System.Windows.Forms.Cursors.Arrow;
							case(ButtonBarStyle.VisualStudio):
							return System.Windows.Forms.Cursors.Arrow;
							case(ButtonBarStyle.OfficeXP):
							return System.Windows.Forms.Cursors.Arrow;
							case(ButtonBarStyle.Office):
							return System.Windows.Forms.Cursors.Arrow;
							default:
							throw new Exception("ItemCursor not set for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// False for the two Outlook styles and true for the other three. The same split is
			/// used by ItemsStayDownWithClick.
			/// </summary>
			internal bool ItemsMoveWithClick
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return false;
							case(ButtonBarStyle.Outlook):
							return false;
							case(ButtonBarStyle.VisualStudio):
							return true;
							case(ButtonBarStyle.OfficeXP):
							return true;
							case(ButtonBarStyle.Office):
							return true;
							default:
							throw new Exception("ItemsMoveWithClick not set for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// OfficeXP is the only style that returns true.
			/// </summary>
			internal bool ItemsRaiseWithHover
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return false;
							case(ButtonBarStyle.Outlook):
							return false;
							case(ButtonBarStyle.VisualStudio):
							return false;
							case(ButtonBarStyle.OfficeXP):
							return true;
							case(ButtonBarStyle.Office):
							return false;
							default:
							throw new Exception("ItemsRaiseWithHover not set for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// Same values as ItemsMoveWithClick. CopyStyleDefaults copies it into the differently
			/// named keepItemSelection field.
			/// </summary>
			internal bool ItemsStayDownWithClick
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return false;
							case(ButtonBarStyle.Outlook):
							return false;
							case(ButtonBarStyle.VisualStudio):
							return true;
							case(ButtonBarStyle.OfficeXP):
							return true;
							case(ButtonBarStyle.Office):
							return true;
							default:
							throw new Exception("ItemsStayDownWithClick not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// True for every style except Office.
			/// </summary>
			internal bool ItemsCheckWhenDown
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return true;
							case(ButtonBarStyle.Outlook):
							return true;
							case(ButtonBarStyle.VisualStudio):
							return true;
							case(ButtonBarStyle.OfficeXP):
							return true;
							case(ButtonBarStyle.Office):
							return false;
							default:
							throw new Exception("ItemsCheckWhenDown not set for style '" + Style.ToString() + "'");
						}
					}
				}

			// Drawing
			internal int LargeItemTextMaxLines
				{
					// Line limit for large-item text: 2 for the Outlook pair, 1 for VisualStudio
					// and 3 for the Office pair.
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return 2;
							case(ButtonBarStyle.Outlook):
							return 2;
							case(ButtonBarStyle.VisualStudio):
							return 1;
							case(ButtonBarStyle.OfficeXP):
							return 3;
							case(ButtonBarStyle.Office):
							return 3;
							default:
							throw new Exception("LargeItemTextMaxLines not implemented for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// Small-item text is limited to one line in every style.
			/// </summary>
			internal int SmallItemTextMaxLines
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return 1;
							case(ButtonBarStyle.Outlook):
							return 1;
							case(ButtonBarStyle.VisualStudio):
							return 1;
							case(ButtonBarStyle.OfficeXP):
							return 1;
							case(ButtonBarStyle.Office):
							return 1;
							default:
							throw new Exception("SmallItemTextMaxLines not implemented for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// Center for every style except VisualStudio, which aligns left, in line with its Near
			/// text and group alignment.
			/// </summary>
			internal System.Windows.Forms.HorizontalAlignment LargeItemImageAlignment
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Windows.Forms.HorizontalAlignment.Center;
							case(ButtonBarStyle.Outlook):
							return System.Windows.Forms.HorizontalAlignment.Center;
							case(ButtonBarStyle.VisualStudio):
							return System.Windows.Forms.HorizontalAlignment.Left;
							case(ButtonBarStyle.OfficeXP):
							return System.Windows.Forms.HorizontalAlignment.Center;
							case(ButtonBarStyle.Office):
							return System.Windows.Forms.HorizontalAlignment.Center;
							default:
							throw new Exception("LargeItemImageAlignment not implemented for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Left for the two Outlook styles and VisualStudio, Center for the two Office styles.
			/// This is the same split that SmallItemTextAlignment uses.
			/// </summary>
			internal System.Windows.Forms.HorizontalAlignment SmallItemImageAlignment
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Windows.Forms.HorizontalAlignment.Left;
							case(ButtonBarStyle.Outlook):
							return System.Windows.Forms.HorizontalAlignment.Left;
							case(ButtonBarStyle.VisualStudio):
							return System.Windows.Forms.HorizontalAlignment.Left;
							case(ButtonBarStyle.OfficeXP):
							return System.Windows.Forms.HorizontalAlignment.Center;
							case(ButtonBarStyle.Office):
							return System.Windows.Forms.HorizontalAlignment.Center;
							default:
							throw new Exception("SmallItemImageAlignment not implemented for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// StringAlignment.Near puts text at the leading edge. Only VisualStudio uses it; the
			/// other styles center large-item text.
			/// </summary>
			internal System.Drawing.StringAlignment LargeItemTextAlignment
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.StringAlignment.Center;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.StringAlignment.Center;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.StringAlignment.Near;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.StringAlignment.Center;
							case(ButtonBarStyle.Office):
							return System.Drawing.StringAlignment.Center;
							default:
							throw new Exception("LargeItemTextAlignment not implemented for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Near for the two Outlook styles and VisualStudio, Center for the two Office styles.
			/// </summary>
			internal System.Drawing.StringAlignment SmallItemTextAlignment
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.StringAlignment.Near;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.StringAlignment.Near;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.StringAlignment.Near;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.StringAlignment.Center;
							case(ButtonBarStyle.Office):
							return System.Drawing.StringAlignment.Center;
							default:
							throw new Exception("SmallItemTextAlignment not implemented for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Only VisualStudio aligns group captions Near. Its error message reuses the "Drawing
			/// distance" wording of the spacing getters below.
			/// </summary>
			internal System.Drawing.StringAlignment GroupAlignment
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.StringAlignment.Center;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.StringAlignment.Center;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.StringAlignment.Near;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.StringAlignment.Center;
							case(ButtonBarStyle.Office):
							return System.Drawing.StringAlignment.Center;
							default:
							throw new Exception("Drawing distance not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// EllipsisCharacter in every style, so overlong large-item text is cut with an
			/// ellipsis.
			/// </summary>
			internal System.Drawing.StringTrimming LargeItemTextTrimming
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.StringTrimming.EllipsisCharacter;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.StringTrimming.EllipsisCharacter;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.StringTrimming.EllipsisCharacter;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.StringTrimming.EllipsisCharacter;
							case(ButtonBarStyle.Office):
							return System.Drawing.StringTrimming.EllipsisCharacter;
							default:
							throw new Exception("LargeItemTextTrimming not implemented for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// None for every style except VisualStudio, which trims with an ellipsis.
			/// </summary>
			internal System.Drawing.StringTrimming SmallItemTextTrimming
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return System.Drawing.StringTrimming.None;
							case(ButtonBarStyle.Outlook):
							return System.Drawing.StringTrimming.None;
							case(ButtonBarStyle.VisualStudio):
							return System.Drawing.StringTrimming.EllipsisCharacter;
							case(ButtonBarStyle.OfficeXP):
							return System.Drawing.StringTrimming.None;
							case(ButtonBarStyle.Office):
							return System.Drawing.StringTrimming.None;
							default:
							throw new Exception("SmallItemTextTrimming not implemented for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// VisualStudio is the only style with a non-zero gap (2). It also differs from the
			/// other styles in inset and spacing.
			/// </summary>
			internal int DrawingGap
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return 0;
							case(ButtonBarStyle.Outlook):
							return 0;
							case(ButtonBarStyle.VisualStudio):
							return 2;
							case(ButtonBarStyle.OfficeXP):
							return 0;
							case(ButtonBarStyle.Office):
							return 0;
							default:
							throw new Exception("Drawing distance not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// 1 for VisualStudio and 0 for every other style.
			/// </summary>
			internal int DrawingInset
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return 0;
							case(ButtonBarStyle.Outlook):
							return 0;
							case(ButtonBarStyle.VisualStudio):
							return 1;
							case(ButtonBarStyle.OfficeXP):
							return 0;
							case(ButtonBarStyle.Office):
							return 0;
							default:
							throw new Exception("Drawing distance not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// 4 in all five styles.
			/// </summary>
			internal int DrawingPadding
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return 4;
							case(ButtonBarStyle.Outlook):
							return 4;
							case(ButtonBarStyle.VisualStudio):
							return 4;
							case(ButtonBarStyle.OfficeXP):
							return 4;
							case(ButtonBarStyle.Office):
							return 4;
							default:
							throw new Exception("Drawing distance not set for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// 6 for every style except VisualStudio, which uses 0.
			/// </summary>
			internal int DrawingSpacing
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return 6;
							case(ButtonBarStyle.Outlook):
							return 6;
							case(ButtonBarStyle.VisualStudio):
							return 0;
							case(ButtonBarStyle.OfficeXP):
							return 6;
							case(ButtonBarStyle.Office):
							return 6;
							default:
							throw new Exception("Drawing distance not set for style '" + Style.ToString() + "'");
						}
					}
				}
			
			/// <summary>
			/// 2 for the two Outlook styles and 0 for the other three.
			/// </summary>
			internal int DrawingIndent
				{
					get
					{
						switch (Style)
						{
							case(ButtonBarStyle.OutlookXP):
							return 2;
							case(ButtonBarStyle.Outlook):
							return 2;
							case(ButtonBarStyle.VisualStudio):
							return 0;
							case(ButtonBarStyle.OfficeXP):
							return 0;
							case(ButtonBarStyle.Office):
							return 0;
							default:
							throw new Exception("Drawing distance not set for style '" + Style.ToString() + "'");
						}
					}
				}

			/// <summary>
			/// Call this on the defaults for the new style, passing the style being left. A setting
			/// is overwritten only while it still equals the old style's default, or is Color.Empty
			/// for colours, so user customisations survive the switch. For example, going from
			/// Outlook to OfficeXP turns a BackColor of ControlDark into Control, but a BackColor
			/// set to Red stays Red.
			/// </summary>
			internal void CopyStyleDefaults(ButtonBar b, ButtonBarStyle oldStyle)
			{
				ButtonBarDefaults oldDefaults;
				// When the style has not changed, this instance serves as the old defaults, so no
				// new object is built. Each setting that matches the default is then rewritten
				// with the same value, and in effect only Empty colours get filled in.
				if (oldStyle == Style)
				{
					oldDefaults = this;
				}
				else
				{
					oldDefaults = new ButtonBarDefaults(oldStyle);
				}

				// Color equality in System.Drawing compares the name and known-colour state as
				// well as the ARGB value. A custom colour with the same ARGB as
				// SystemColors.Control therefore counts as customised and is kept. Colours are
				// assigned through the public properties.
				if (b.backColor == oldDefaults.BackColor || b.backColor == System.Drawing.Color.Empty)
					b.BackColor = this.BackColor;
				
				if (b.darkShadowColor == oldDefaults.DarkShadowColor || b.darkShadowColor == System.Drawing.Color.Empty)
					b.DarkShadowColor = this.DarkShadowColor;

				if (b.highlightColor == oldDefaults.HighlightColor || b.highlightColor == System.Drawing.Color.Empty)
					b.HighlightColor = this.HighlightColor;

				if (b.shadowColor == oldDefaults.ShadowColor || b.shadowColor == System.Drawing.Color.Empty)
					b.ShadowColor = this.ShadowColor;

				if (b.groupForeColor == oldDefaults.GroupForeColor || b.groupForeColor == System.Drawing.Color.Empty)
					b.GroupForeColor = this.GroupForeColor;

				// The down, hover and plain group back colours, including the "To" ends of their
				// gradients, are all compared with the single GroupBackColor default and reset to
				// it.
				if (b.groupDownBackColor == oldDefaults.GroupBackColor || b.groupDownBackColor == System.Drawing.Color.Empty)
					b.GroupDownBackColor = this.GroupBackColor;

				if (b.groupDownBackColorTo == oldDefaults.GroupBackColor || b.groupDownBackColorTo == System.Drawing.Color.Empty)
					b.GroupDownBackColorTo = this.GroupBackColor;

				if (b.groupDownForeColor == oldDefaults.GroupForeColor || b.groupDownForeColor == System.Drawing.Color.Empty)
					b.GroupDownForeColor = this.GroupForeColor;

				if (b.groupHoverBackColor == oldDefaults.GroupBackColor || b.groupHoverBackColor == System.Drawing.Color.Empty)
					b.GroupHoverBackColor = this.GroupBackColor;

				if (b.groupHoverBackColorTo == oldDefaults.GroupBackColor || b.groupHoverBackColorTo == System.Drawing.Color.Empty)
					b.GroupHoverBackColorTo = this.GroupBackColor;

				if (b.groupHoverForeColor == oldDefaults.GroupForeColor || b.groupHoverForeColor == System.Drawing.Color.Empty)
					b.GroupHoverForeColor = this.GroupForeColor;

				if (b.groupBackColor == oldDefaults.GroupBackColor || b.groupBackColor == System.Drawing.Color.Empty)
					b.GroupBackColor = this.GroupBackColor;

				if (b.groupBackColorTo == oldDefaults.GroupBackColor || b.groupBackColorTo == System.Drawing.Color.Empty)
					b.GroupBackColorTo = this.GroupBackColor;

				if (b.itemBackColor == oldDefaults.ItemBackColor || b.itemBackColor == System.Drawing.Color.Empty)
					b.ItemBackColor = this.ItemBackColor;

				if (b.itemForeColor == oldDefaults.ItemForeColor || b.itemForeColor == System.Drawing.Color.Empty)
					b.ItemForeColor = this.ItemForeColor;

				if (b.itemDownBackColor == oldDefaults.ItemDownBackColor || b.itemDownBackColor == System.Drawing.Color.Empty)
					b.ItemDownBackColor = this.ItemDownBackColor;

				if (b.itemDownForeColor == oldDefaults.ItemDownForeColor || b.itemDownForeColor == System.Drawing.Color.Empty)
					b.ItemDownForeColor = this.ItemDownForeColor;

				if (b.itemHoverBackColor == oldDefaults.ItemHoverBackColor || b.itemHoverBackColor == System.Drawing.Color.Empty)
					b.ItemHoverBackColor = this.ItemHoverBackColor;

				if (b.itemHoverForeColor == oldDefaults.ItemHoverForeColor || b.itemHoverForeColor == System.Drawing.Color.Empty)
					b.ItemHoverForeColor = this.ItemHoverForeColor;

				if (b.itemHighlightColor == oldDefaults.ItemHighlightColor || b.itemHighlightColor == System.Drawing.Color.Empty)
					b.ItemHighlightColor = this.ItemHighlightColor;

				if (b.itemShadowColor == oldDefaults.ItemShadowColor || b.itemShadowColor == System.Drawing.Color.Empty)
					b.ItemShadowColor = this.ItemShadowColor;

				// From here on, non-colour settings have no Empty case and are replaced only when
				// they equal the old default. They are written straight to the backing fields
				// instead of through the public setters used above.
				if (b.groupCursor == oldDefaults.GroupCursor)
					b.groupCursor = this.GroupCursor;

				if (b.itemCursor == oldDefaults.ItemCursor)
					b.itemCursor = this.ItemCursor;

				if (b.itemBorderStyle == oldDefaults.ItemBorder)
					b.itemBorderStyle = this.ItemBorder;

				if (b.itemsMoveWithClick == oldDefaults.ItemsMoveWithClick)
					b.itemsMoveWithClick = this.ItemsMoveWithClick;

				if (b.itemsRaiseWithHover == oldDefaults.ItemsRaiseWithHover)
					b.itemsRaiseWithHover = this.ItemsRaiseWithHover;

				// The stay-down default is stored in keepItemSelection, despite the difference in
				// names.
				if (b.keepItemSelection == oldDefaults.ItemsStayDownWithClick)
					b.keepItemSelection = this.ItemsStayDownWithClick;

				if (b.groupAlignment == oldDefaults.GroupAlignment)
					b.groupAlignment = this.GroupAlignment;

				if (b.largeItemAlignment == oldDefaults.LargeItemTextAlignment)
					b.largeItemAlignment = this.LargeItemTextAlignment;

				if (b.largeItemImageAlignment == oldDefaults.LargeItemImageAlignment)
					b.largeItemImageAlignment = this.LargeItemImageAlignment;

				if (b.largeItemTrimming == oldDefaults.LargeItemTextTrimming)
					b.largeItemTrimming = this.LargeItemTextTrimming;

				if (b.largeItemMaxLines == oldDefaults.LargeItemTextMaxLines)
					b.largeItemMaxLines = this.LargeItemTextMaxLines;

				if (b.smallItemAlignment == oldDefaults.SmallItemTextAlignment)
					b.smallItemAlignment = this.SmallItemTextAlignment;

				if (b.smallItemImageAlignment == oldDefaults.SmallItemImageAlignment)
					b.smallItemImageAlignment = this.SmallItemImageAlignment;

				if (b.smallItemTrimming == oldDefaults.SmallItemTextTrimming)
					b.smallItemTrimming = this.SmallItemTextTrimming;

				if (b.smallItemMaxLines == oldDefaults.SmallItemTextMaxLines)
					b.smallItemMaxLines = this.SmallItemTextMaxLines;

				// ShowSingleGroup is compared and copied the same way as the other defaults.
				if (b.showSingleGroupHeader == oldDefaults.ShowSingleGroup)
					b.showSingleGroupHeader = this.ShowSingleGroup;

				// Circle through groups and change any views to match the new style
				foreach (Group group in b.groupCollection)
				{
					// Large views fall back to small, and then small views fall back to large, in
					// that order. If a style supported neither view, a LargeIcons group would be
					// set to SmallIcons and then straight back to LargeIcons.
					if (group.view == ButtonBarView.LargeIcons && !SupportsLargeIcons)
						group.view = ButtonBarView.SmallIcons;
					if (group.view == ButtonBarView.SmallIcons && !SupportsSmallIcons)
						group.view = ButtonBarView.LargeIcons;
				}

			}
		}
		#endregion

		#region TypeEditors
		/// <summary>
		/// Property-grid editor that draws a small preview image next to a ButtonBarStyle value
		/// instead of offering a custom edit UI.
		/// </summary>
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal class ButtonBarStyleEditor : System.Drawing.Design.UITypeEditor
		{
			// perform drawing
			[ObfuscationAttribute(Exclude = false)]
			public override void PaintValue(System.Drawing.Design.PaintValueEventArgs pe)
			{
				// Any failure, such as a missing bitmap resource or a value that is not a
				// ButtonBarStyle, is swallowed by the empty catch, and the preview area is simply
				// left unpainted.
				try
				{
					ButtonBarStyle value = (ButtonBarStyle)pe.Value;
					// The resource name is built from the enum name: Office looks up
					// "StyleOffice.bmp" as an embedded resource, resolved relative to ButtonBar's
					// namespace by the Bitmap(Type, string) constructor.
					Image o = new Bitmap(typeof(ButtonBar), "Style" + value + ".bmp");
					pe.Graphics.DrawImage(o, pe.Bounds);
					// A new bitmap is loaded on every paint, so it is released straight away.
					o.Dispose();
				}
				catch
				{
				}
			}

			// need paint area
			public override bool GetPaintValueSupported(System.ComponentModel.ITypeDescriptorContext context)
			{
				// Returning true makes the property grid reserve a preview box and call
				// PaintValue.
				return true;
			}
		}
		#endregion

		#region Designer Class
		/// <summary>
		/// Design-time helper for ButtonBar that adds context-menu verbs for creating groups and
		/// items.
		/// </summary>
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal class ButtonBarDesigner : System.Windows.Forms.Design.ControlDesigner
		{
			/// <summary>
			/// Built on the first request for Verbs and then returned as-is on later requests.
			/// </summary>
			private System.ComponentModel.Design.DesignerVerbCollection verbs=null;

			public override System.ComponentModel.Design.DesignerVerbCollection Verbs
			{
				get
				{
					// If Control is not a ButtonBar, no collection is built and null is returned.
					ButtonBar control = Control as ButtonBar;
					if(verbs == null && control != null)
					{
						verbs = new System.ComponentModel.Design.DesignerVerbCollection();
						// In the full version Add Group is always offered; otherwise it appears
						// only while there are fewer than two groups.
						if (control.IsFullVersion || (!control.IsFullVersion && control.Groups.Count < 2))
							verbs.Add(new System.ComponentModel.Design.DesignerVerb("Add Group", new System.EventHandler(this.OnAddGroup)));

						if (control.IsFullVersion)
							verbs.Add(new System.ComponentModel.Design.DesignerVerb("Add Item", new System.EventHandler(this.OnAddItem)));
						else
						{
							// Outside the full version, Add Item depends on how many groups exist.
							// One group qualifies below 4 items, and two groups qualify below 6
							// items in total. With zero groups there is no Add Item verb.
							if (control.Groups.Count == 1)
							{
								if (control.Groups[0].Items.Count < 4)
									verbs.Add(new System.ComponentModel.Design.DesignerVerb("Add Item", new System.EventHandler(this.OnAddItem)));
							}
							else if (control.Groups.Count == 2)
							{
								// For example, groups with 3 and 2 items total 5 and get the verb,
								// while 3 and 3 total 6 and do not.
								if (control.Groups[0].Items.Count + control.Groups[1].Items.Count < 6)
									verbs.Add(new System.ComponentModel.Design.DesignerVerb("Add Item", new System.EventHandler(this.OnAddItem)));
							}
						}
					}
					return verbs;
				}
			}

			/// <summary>
			/// Appends a newly constructed Group to the control's Groups collection.
			/// </summary>
			private void OnAddGroup(object sender, System.EventArgs e)
			{
				ButtonBar control = Control as ButtonBar;
				if (control != null)
				{
					control.Groups.Add(new ButtonBar.Group());
				}
			}

			/// <summary>
			/// Adds a new Item to whichever group is currently selected, not necessarily the last
			/// one.
			/// </summary>
			private void OnAddItem(object sender, System.EventArgs e)
			{
				ButtonBar control = Control as ButtonBar;
				if (control != null)
				{
					control.SelectedGroup.Items.Add(new ButtonBar.Item());				
				}
			}

			/// <summary>
			/// Forwards to the control's About method.
			/// </summary>
			private void OnAbout(object sender, System.EventArgs e)
			{
				ButtonBar control = Control as ButtonBar;
				if (control != null)
				{
					control.About();
				}
			}
		}
		#endregion

		#region Specialised TypeConverters
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal partial class GroupConverter : System.ComponentModel.ComponentConverter
		{
			/// <summary>
			/// Registers Group as the component type this converter handles.
			/// </summary>
			public GroupConverter() : base(typeof(ButtonBar.Group))
			{
			}

			[ObfuscationAttribute(Exclude = false)]
			public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
			{
				// Answers yes for InstanceDescriptor and string targets; every other target type
				// is left to ComponentConverter.
				if (destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor) || destinationType == typeof(string))
					return true;

				return base.CanConvertTo (context, destinationType);
			}
		}
		#endregion
	}
}
