/*
 * Renders the selected group's item area into a back buffer, draws the scroll arrows, and slides
 * images in a scroll animation. It also runs in-place renaming of groups and items and feeds
 * mouse, wheel, drag and layout events into the bar's shared handlers. RenderGroup and
 * CanScrollGroup both measure the bar's one scrollBias against the group's groupImage.
 * DrawScrollArrow stores upArrowBounds and downArrowBounds, which DrawScrollAnimation and
 * OnDragOver read later. BeginEdit sets editTarget and adds a TextBox named by EditorName; Enter,
 * Escape or leaving focus removes that box and clears editTarget. The designer properties hide
 * some inherited members and pass group color changes on to dependent colors that still match the
 * old value.
 */
using System;

using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace GallaVio.Windows.Controls
{
	#region ButtonBar

	public sealed partial class ButtonBar : Control
	{
		#region OTHER METHODS

		#region RenderGroupBackground

		/// <summary>
		/// Rebuilds group.cachedBitmap at the size of GetScrollAreaBounds(true). It fills the
		/// bitmap from the first source that applies: the group's tiled background image, then the
		/// group's own gradient, then the bar's gradient.
		/// </summary>
		internal void RenderGroupBackground(Group group)
		{
            // The old bitmap is disposed before a new one is made, so its memory is freed. A new
            // bitmap is always made because the area size may have changed since the last call.
            if (group.cachedBitmap != null)
            {
                group.cachedBitmap.Dispose();
                group.cachedBitmap = null;
            }
            
            Rectangle rect = this.GetScrollAreaBounds(true);

            group.cachedBitmap = new Bitmap(rect.Width,rect.Height);
			Graphics g = Graphics.FromImage(group.cachedBitmap);

			// The bitmap is its own drawing surface, so the fill starts at its origin rather than
			// at the area's position in the control.
			rect.X = 0;
			rect.Y = 0;

            if (group.BackgroundImage != null)
            {
                Brush textureBrush = new TextureBrush(group.BackgroundImage, System.Drawing.Drawing2D.WrapMode.Tile);
                g.FillRectangle(textureBrush, rect);
                textureBrush.Dispose();
            }
            else
            {
                // An Empty or Transparent group color makes the group use the bar's backColor,
                // backColorTo and backFillStyle.
                if (group.backColor != Color.Empty && group.backColor != Color.Transparent)
                {
                    GraphicsHelper.FillGradient(g, rect, group.backFillStyle, group.backColor, group.backColorTo);
                }
                else
                {
                    GraphicsHelper.FillGradient(g, rect, this.backFillStyle, this.backColor, this.backColorTo);
                }
            }
			g.Dispose();
		}

		#endregion

		#region RenderGroup

		/// <summary>
		/// Paints the group's background into the area below its header. It then copies the
		/// visible slice of the item image, starting at scrollBias, into the item area. Nothing is drawn
		/// until both the item image and the back buffer exist.
		/// </summary>
		internal void RenderGroup(Group group)
		{
			if (group.groupImage == null || this.backBuffer == null) return;

			Graphics g = Graphics.FromImage(this.backBuffer);
			// groupRect (flag false) is where item pixels are copied to; areaRect (flag true) is
			// the larger area that receives the background first.
			Rectangle groupRect = this.GetScrollAreaBounds(false);

			// Source slice of the item image: rows from scrollBias down for the height of the item
			// area. For example, scrollBias 40 and area height 200 copy rows 40 to 239.
			Rectangle rect = new Rectangle(0,this.scrollBias,group.groupImage.Width,groupRect.Height);
			// Both scroll states are read before any drawing; they decide whether each arrow is
			// drawn and whether it is drawn as enabled.
			Boolean up = this.CanScrollGroup(group, true);
			Boolean down = this.CanScrollGroup(group, false);
			Boolean alwaysVisible = this.defaults.GetScrollArrowAlwaysVisible();
			Rectangle areaRect = this.GetScrollAreaBounds(true);
            
			if (group.BackgroundImage != null)
            {
                Brush textureBrush = new TextureBrush(group.BackgroundImage, System.Drawing.Drawing2D.WrapMode.Tile);
				// The tiled fill goes through a temporary bitmap drawn at 0,0. This starts the
				// tile pattern at the area's corner, as in RenderGroupBackground, and not at the
				// back buffer's origin.
				Bitmap image2 = new Bitmap(areaRect.Width,areaRect.Height);
				Graphics g2 = Graphics.FromImage(image2);
                Rectangle rect2 = areaRect;
				rect2.X = 0;
				rect2.Y = 0;
                g2.FillRectangle(textureBrush, rect2);
                textureBrush.Dispose();
                textureBrush = null;

				g2.Dispose();
				g2 = null;

				g.DrawImage(image2,areaRect);

				image2.Dispose();
				image2 = null;
                
            }
            else
            {
                if (group.backColor != Color.Empty && group.backColor != Color.Transparent)
                {
                    GraphicsHelper.FillGradient(g, areaRect, group.backFillStyle, group.backColor, group.backColorTo);
                }
                else
                {
                    GraphicsHelper.FillGradient(g, areaRect, this.backFillStyle, this.backColor, this.backColorTo);
                }
            }

			// Items are drawn over the background, and the arrows after that, so the arrows lie on
			// top of the items.
			g.DrawImage(group.groupImage,groupRect,rect, GraphicsUnit.Pixel);
			
			// When arrows are always visible, an arrow that cannot scroll is still drawn, but
			// disabled, because enabled is passed as down or up.
			if (down || alwaysVisible) this.DrawScrollArrow(g, false, false, down);
			if (up || alwaysVisible) this.DrawScrollArrow(g, true, false, up);

			g.Dispose();
			g = null;
		}
		#endregion

		#region CanScrollGroup

		/// <summary>
		/// Scrolling up is possible while scrollBias is above 0. Scrolling down is possible while
		/// the bottom of the visible window is above the image's bottom. Example: image height 500,
		/// area height 200, scrollBias 300 gives 500 &lt; 500, which is false, so the group is at
		/// its end. A group with no image cannot scroll either way.
		/// </summary>
		internal bool CanScrollGroup(Group group, bool up)
		{
			if (group.groupImage == null) return false;
			
			if (up)
			{
				return (this.scrollBias > 0);
			}
			else
			{
				return ((this.scrollBias + this.GetScrollAreaBounds(false).Height) < group.groupImage.Height);
			}
		}

		#endregion

		#region DrawScrollArrow

		/// <summary>
		/// Draws the up or down scroll arrow and stores its bounds for the hit tests. The Outlook
		/// and Office styles place it in the corner of the item area; the Visual Studio style
		/// places it beside a header, in the room PaintGroup leaves there: the up arrow beside the
		/// selected group's header, the down arrow beside the next header or at the bottom.
		/// </summary>
		internal void DrawScrollArrow(Graphics g, bool up, bool pressed, bool enabled)
		{
			Rectangle rect;

			// Item-area placement: a square the size of the system scroll bar width, 2 pixels in
			// from the top or bottom corner. With right-to-left it sits on the left side.
			if (this.defaults.GetScrollArrowOnItemArea())
			{
				Rectangle area = this.GetScrollAreaBounds(false);
				int size = SystemInformation.VerticalScrollBarWidth;
				int x = (this.RightToLeft == RightToLeft.Yes) ? area.Left + 2 : area.Right - size - 2;
				rect = new Rectangle(x, up ? area.Top + 2 : area.Bottom - size - 2, size, size);
			}
			else
			{
				// Header placement: a box groupHeight + 2 wide and groupHeight high near the right
				// border, or at borderDistance for right-to-left. The default y is the bottom row
				// of the bar, and it is used for the down arrow when no visible group follows the
				// selected one.
				int borderDistance = this.defaults.PrimaryDrawingDistance;
				int x = (this.RightToLeft == RightToLeft.Yes) ? borderDistance : this.Width - borderDistance - this.groupHeight - 2;
				int y = this.Height - borderDistance - this.groupHeight;

				if (up)
				{
					// The up arrow lines up with the selected group's header, so a selected group
					// must exist on this path.
					y = this.SelectedGroup.cachedBounds.Y;
					// hasScrollArrows ends up true only on the selected group and false on every
					// other group.
					foreach (Group group in this.groupCollection)
					{
						group.hasScrollArrows = (group == this.SelectedGroup);
					}
				}
				else
				{
					// The down arrow sits beside the first visible header after the selected
					// group.
					Group[] groupsAfter = this.GetVisibleGroupsAfter(this.selectedGroupIndex);
					if (groupsAfter.Length > 0)
					{
						y = groupsAfter[0].cachedBounds.Y;
					}
				}

				rect = new Rectangle(x, y, this.groupHeight + 2, this.groupHeight);
			}

			// The bounds are stored before drawing, so the hit tests see them even when the themed
			// draw returns early.
			if (up)
			{
				this.upArrowBounds = rect;
			}
			else
			{
				this.downArrowBounds = rect;
			}

			// Pressed wins over disabled, so a pressed arrow is drawn pressed even when enabled is
			// false.
			ThemeRenderer.ScrollBarPart part = pressed ? ThemeRenderer.ScrollBarPart.Pressed : (enabled ? ThemeRenderer.ScrollBarPart.Normal : ThemeRenderer.ScrollBarPart.Disabled);

			// Themed drawing is tried first. If visual styles are off or DrawScrollBarPart returns
			// false, the arrow is painted as a gradient box with a two-tone border.
			if (this.IsVisualStyleActive() && ThemeRenderer.DrawScrollBarPart(g, this.Handle, part, up, rect))
			{
				return;
			}

			Color top, bottom, clickTop, clickBottom;
			this.defaults.GetScrollArrowDetail(this, pressed, out top, out bottom, out clickTop, out clickBottom);
			GraphicsHelper.FillGradient(g, rect, this.ScrollBackFillStyle, this.ScrollBackColor, this.ScrollBackColorTo);
			GraphicsHelper.DrawTwoToneBorder(g, rect, pressed ? clickTop : top, pressed ? clickBottom : bottom);

			// The glyph is a small triangle in the middle, moved one pixel when pressed.
			int cx = rect.X + rect.Width / 2 + (pressed ? 1 : 0);
			int cy = rect.Y + rect.Height / 2 + (pressed ? 1 : 0);
			// For up, tip is -2: the base points are at cy + 2 and the apex at cy - 3, so the
			// triangle points up. For down the signs flip, giving base cy - 2 and apex cy + 3.
			int tip = up ? -2 : 2;
			Brush brush = new SolidBrush(enabled ? this.ScrollForeColor : SystemColors.GrayText);
			g.FillPolygon(brush, new Point[] { new Point(cx - 4, cy - tip), new Point(cx + 4, cy - tip), new Point(cx, cy + tip + (up ? -1 : 1)) });
			brush.Dispose();
		}

		#endregion

		#region DrawScrollAnimation

		/// <summary>
		/// Slides imageTop by offset pixels, one redraw per step, with steps that shrink as the
		/// target nears. Each step is a tenth of the remaining distance plus a fixed minStep,
		/// which is offset/10, or offset/3 when scrollingItems is set. For example, offset 100
		/// without scrollingItems gives steps of 20, 18, 16 and so on. A negative offset gives
		/// negative steps, and an offset of 0 ends after one pass. Any drawing exception ends the animation without
		/// being reported.
		/// </summary>
		internal void DrawScrollAnimation(Graphics g, Rectangle rect, Image imageTop, Image imageBottom, int offset, int startY, Rectangle selectRectangle, Brush brush, FillStyle backFillStyle, Color backColor, Color backColorTo, bool scrollingItems)
		{
			// currentY starts at startY, so currentY - startY is the distance moved so far.
			int currentY = startY;
			int animateValue = 0;
			// Integer division: offset 100 gives minStep 10, or 33 when scrollingItems is set; an
			// offset between -9 and 9 gives 0 without scrollingItems.
			int minStep = offset/10;

			bool animate = true;
			bool canOffsetUp = false;
			bool canOffsetDown = false;

			if (scrollingItems)
			{
				minStep = offset/3;
			}

			try
			{
				
				// A null top image ends the method before anything is drawn.
				if (imageTop == null) return;

				// The first frame shows imageTop from row startY, before any step is taken.
				g.DrawImage(imageTop, rect, new Rectangle(0, currentY, rect.Width, rect.Height), GraphicsUnit.Pixel);

				if (scrollingItems)
				{
					Group group = this.SelectedGroup;
					// Arrows are redrawn during the animation only when the group can scroll that
					// way and DrawScrollArrow has already stored bounds for that arrow.
					canOffsetUp = this.CanScrollGroup(group, true) && this.upArrowBounds != Rectangle.Empty;
					canOffsetDown = this.CanScrollGroup(group, false) && this.downArrowBounds != Rectangle.Empty;
				}

				while(animate)
				{
					// The fixed minStep part keeps each step at least offset/10 (or offset/3)
					// pixels, and at least one pixel, so the loop always moves towards its end point.
					animateValue = ((offset-(currentY-startY))/10) + minStep;
					// An animateValue of 0 becomes the sign of offset, so with minStep at 0 a
					// small offset still moves by one pixel per step.
					if (animateValue == 0) animateValue = Math.Sign(offset);
					
					currentY = currentY + animateValue;

					// The end test depends on direction: a negative offset stops once currentY has
					// gone below startY + offset.
					if (offset < 0)
					{
						// Only positions strictly short of the end point are drawn. The step that
						// reaches or passes the end point just ends the loop.
						animate = currentY > (startY + offset);
					}
					else
					{
						animate = (currentY - startY) < offset;
					}

					if (animate) 
					{
						// With two images, the top currentY rows of imageBottom fill the upper
						// part of rect, and imageTop is drawn starting at y = currentY. The
						// boundary between them moves down as currentY grows.
						if (imageBottom != null)
						{
							g.DrawImage(imageBottom, new Rectangle(rect.X, rect.Y, rect.Width, currentY), new Rectangle(0, 0, rect.Width, currentY), GraphicsUnit.Pixel);
							g.DrawImage(imageTop, new Rectangle(rect.X, currentY, rect.Width, rect.Height - currentY), new Rectangle(0, 0, rect.Width, rect.Height - currentY), GraphicsUnit.Pixel);
						}
						else
						{
							// With one image, selectRectangle is cleared first with the brush, or
							// with a gradient when both colors are set. Then imageTop is drawn
							// from row currentY, so the content appears to slide.
							if (brush != null)
							{
								g.FillRectangle(brush, selectRectangle);
							}
							else if (backColor != Color.Empty && backColorTo != Color.Empty)
							{
								GraphicsHelper.FillGradient(g, selectRectangle, backFillStyle, backColor, backColorTo);
							}

							g.DrawImage(imageTop, rect, new Rectangle(0, currentY, rect.Width, rect.Height), GraphicsUnit.Pixel);

							// While items scroll, the arrow in the direction of travel is drawn
							// pressed: a negative offset presses up and a positive one presses
							// down. Otherwise the frame is redrawn over the moved image.
							if (scrollingItems)
							{
								if (canOffsetUp)
								{
									this.DrawScrollArrow(g,true,(offset<0),true);
								}

								if (canOffsetDown)
								{
									this.DrawScrollArrow(g,false,(offset>0),true);
								}
							}
							else
							{
								this.DrawFrame(g);
							}
						}
					}
				}
				
			}
			catch
			{
			}
		}

		#endregion

		#region BeginEdit

		/// <summary>
		/// The name of the in-place editor. Only the control of that name is removed when editing
		/// ends, so the child controls of groups stay on the bar.
		/// </summary>
		private const string EditorName = "editor";

		/// <summary>
		/// Opens an in-place TextBox over a group header or an item caption. Any other argument
		/// just clears editTarget. editTarget holds the object being renamed until the
		/// editor is removed.
		/// </summary>
		internal void BeginEdit(object target)
		{
			if (target is Item || target is Group) 
			{
				TextBox editor = new TextBox();
				editor.Name = EditorName;

				Rectangle rect = Rectangle.Empty;
				string text = "";

				editor.RightToLeft = this.RightToLeft;

				// A group editor covers the cached header bounds, moved down one pixel, and uses
				// the group font and group text alignment.
				if (target is Group)
				{
					Group group = (Group)target;
					text = group.Text;
					rect = group.cachedBounds;
					editor.Font = this.GroupFont;
					rect.Y += 1;
					// Maps StringAlignment to HorizontalAlignment: Near to Left, Far to Right,
					// Center to Center.
					switch (this.groupAlignment)
					{
						case StringAlignment.Center :
							editor.TextAlign = HorizontalAlignment.Center;
							break;
						case StringAlignment.Near :
							editor.TextAlign = HorizontalAlignment.Left;
							break;
						case StringAlignment.Far :
							editor.TextAlign = HorizontalAlignment.Right;
							break;
					}
				}
				if (target is Item)
				{
					Item item = (Item)target;
					Rectangle groupRect = this.GetScrollAreaBounds(false);
					StringAlignment textAlignment = StringAlignment.Center;
					int textLimit = 0;

					text = item.Text;
					rect = item.textBounds;
					editor.Font = this.ItemFont;
					// The caption box is grown by 2 pixels above and below so the TextBox border
					// does not cover the text.
					rect.Height = rect.Height + 4;
					rect.Y = rect.Y - 2;

					// The group's view chooses the alignment and the line limit. A limit of 0
					// makes a single-line editor.
					if (item.Parent.View == ButtonBarView.LargeIcons)
					{
						textAlignment = this.largeItemAlignment;
						textLimit = this.largeItemMaxLines;
					}
					else
					{
						textAlignment = this.smallItemAlignment;
						textLimit = this.smallItemMaxLines;
					}
					
					editor.TextAlign = TextUtilities.ToHorizontalAlignment(textAlignment);
					editor.Multiline = !(textLimit == 0);

					// A multiline editor grows another 2 pixels each way. Example: textBounds Y
					// 30, height 14 becomes Y 26, height 22.
					if (editor.Multiline)
					{
						rect.Height = rect.Height + 4;
						rect.Y = rect.Y - 2;
					}

					// The editor is clipped at the item's bottom. With the numbers above and an
					// item bottom of 45, the height becomes 19.
					if (rect.Top + rect.Height > item.bounds.Bottom)
					{
						rect.Height = item.bounds.Bottom - rect.Top;
					}

					// Item bounds are in item-image coordinates. Adding the area origin and
					// subtracting scrollBias gives control coordinates: Y 26 with area Y 60 and
					// scrollBias 40 gives 46.
					rect.X = rect.X + groupRect.X;
					rect.Y = (rect.Y + groupRect.Y) - this.scrollBias;

					// The minimum height of 10 is applied after clipping, so a very short item
					// still gets a usable box.
					if (rect.Height < 10)
					{
						rect.Height = 10;
					}
				}

				// Any earlier editor is removed first, so at most one control named by EditorName
				// is on the bar. editTarget is set only after this, so cleanup run by the removal
				// cannot clear the new target.
				this.Controls.RemoveByKey(EditorName);

				this.editTarget = target;
				
				editor.BorderStyle = BorderStyle.FixedSingle;
				editor.Text = text;
				editor.Left = rect.Left;
				editor.Top = rect.Top;
				editor.Width = rect.Width;
				editor.Height = rect.Height;

				// Does the same as CommitEdit. Keys other than Enter and Escape leave the edit
				// open.
				editor.KeyUp += delegate(object sender, KeyEventArgs e)
				{
					bool removeControl = false;
					if (this.editTarget != null && sender is TextBox)
					{
						TextBox localEditor = (TextBox)sender;
						// Enter trims trailing whitespace and unhooks Leave before the editor is
						// removed, so OnEditLeave does not run for this removal. The text is then
						// applied directly, or through the rename event unless a handler sets
						// CancelEdit.
						if (e.KeyCode == Keys.Enter) // When enter is pressed..
						{
							localEditor.Text = localEditor.Text.TrimEnd();
							localEditor.Leave -= new EventHandler(this.OnEditLeave);

							if (this.editTarget is Group) //...and a group is in edit mode..
							{
								Group group = (Group)this.editTarget;
								if (this.groupRenamed == null)
								{
									group.Text = localEditor.Text;
								}
								else
								{
									GroupRenamedEventArgs groupRenamedEventArgs = new GroupRenamedEventArgs(group, localEditor.Text);
									this.groupRenamed(this, groupRenamedEventArgs);
									if (!groupRenamedEventArgs.CancelEdit)
									{
										group.Text = localEditor.Text;
									}
								}
							}

							if (this.editTarget is Item) //...and an item is in edit mode..
							{
								Item item = (Item)this.editTarget;
								if (this.itemRenamed == null)
								{
									item.Text = localEditor.Text;
								}
								else
								{
									ItemRenamedEventArgs itemRenamedEventArgs = new ItemRenamedEventArgs(item, localEditor.Text);
									this.itemRenamed(this, itemRenamedEventArgs);
									if (!itemRenamedEventArgs.CancelEdit)
									{
										item.Text = localEditor.Text;
									}
								}
							}
							removeControl = true;
						}

						// Escape discards the typed text; only the editor is removed.
						if (e.KeyCode == Keys.Escape) // If escape is pressed.
						{
							localEditor.Leave -= new EventHandler(this.OnEditLeave);
							removeControl = true;
						}
					}
					else
					{
						// A key on an editor with no edit target, or from a sender that is not a
						// TextBox, just removes the editor.
						removeControl = true;
					}
					// editTarget is reset in finally so it is cleared even if removing the
					// editor throws.
					if (removeControl) 
					{
						try
						{
							this.Controls.RemoveByKey(EditorName);
						}
						finally
						{
							this.editTarget = null;
						}
					}
				};

				// Losing focus ends the edit through OnEditLeave, which does not apply the typed
				// text.
				editor.Leave += new EventHandler(this.OnEditLeave);

				this.Controls.Add(editor);
				// The editor takes focus so typing goes straight to it.
				editor.Focus();
			}
			else
			{
				this.editTarget = null;
			}
		}

		/// <summary>
		/// Removes the editor and clears editTarget without applying any text, so typed changes are
		/// discarded when focus moves away.
		/// </summary>
		private void OnEditLeave(object sender, EventArgs e)
		{
			try
			{
				this.Controls.RemoveByKey(EditorName);
			}
			finally
			{
				this.editTarget = null;
			}
		}

		#endregion
		/// <summary>
		/// Has the same Enter, Escape and cleanup rules as the editor's KeyUp handler in
		/// BeginEdit.
		/// </summary>
		internal void CommitEdit(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// Unlike the Leave path, only Enter applies the text, and only when editTarget is
			// still set.
			bool removeControl = false;
			if (this.editTarget != null && sender is TextBox)
			{
				TextBox localEditor = (TextBox)sender;
				if (e.KeyCode == Keys.Enter) // When enter is pressed..
				{
					localEditor.Text = localEditor.Text.TrimEnd();
					localEditor.Leave -= new EventHandler(this.OnEditLeave);

					if (this.editTarget is Group) //...and a group is in edit mode..
					{
						Group group = (Group)this.editTarget;
						if (this.groupRenamed == null)
						{
							group.Text = localEditor.Text;
						}
						else
						{
							GroupRenamedEventArgs groupRenamedEventArgs = new GroupRenamedEventArgs(group, localEditor.Text);
							this.groupRenamed(this, groupRenamedEventArgs);
							if (!groupRenamedEventArgs.CancelEdit)
							{
								group.Text = localEditor.Text;
							}
						}
					}

					if (this.editTarget is Item) //...and an item is in edit mode..
					{
						Item item = (Item)this.editTarget;
						if (this.itemRenamed == null)
						{
							item.Text = localEditor.Text;
						}
						else
						{
							ItemRenamedEventArgs itemRenamedEventArgs = new ItemRenamedEventArgs(item, localEditor.Text);
							this.itemRenamed(this, itemRenamedEventArgs);
							if (!itemRenamedEventArgs.CancelEdit)
							{
								item.Text = localEditor.Text;
							}
						}
					}
					removeControl = true;
				}

				if (e.KeyCode == Keys.Escape) // If escape is pressed.
				{
					localEditor.Leave -= new EventHandler(this.OnEditLeave);
					removeControl = true;
				}
			}
			else
			{
				removeControl = true;
			}
			if (removeControl) 
			{
				try
				{
					this.Controls.RemoveByKey(EditorName);
				}
				finally
				{
					this.editTarget = null;
				}
			}
		}
		#region ScrollToItem

		/// <summary>
		/// Scrolls the items of the item's group until the item is in view.
		/// </summary>
		/// <param name="item">The item to bring into view.</param>
		internal void ScrollToItem(Item item)
		{
			// Selecting the parent group first makes firstVisibleIndex and scrollBias refer to
			// that group. An action group's parent is not selected.
			if (!item.Parent.isActionGroup)
			{
				this.SelectedGroup = item.Parent;
			}

			// The item's position in its group is compared with firstVisibleIndex, the first item
			// in view.
			int itemIndex = item.Parent.items.IndexOf(item);

			if (itemIndex == this.firstVisibleIndex)
			{
				return;
			}
			else if (itemIndex < this.firstVisibleIndex)
			{
				// The do-while scrolls up at least once, one step at a time, until the item is the
				// first visible item or above it.
				do
				{
					this.ScrollSelectedGroup(true);
				} while (itemIndex < this.firstVisibleIndex);
			}
			else
			{
				Rectangle groupRectangle = this.GetScrollAreaBounds(false);
				// The item's bottom in view coordinates is bounds.Bottom minus scrollBias. Bottom
				// 520 with scrollBias 300 gives 220, which is more than an area height of 200, so
				// scrolling down starts. An item below firstVisibleIndex that already fits causes
				// no scrolling.
				if ((item.bounds.Bottom - this.scrollBias) > groupRectangle.Height)
				{
					// Scrolling stops where ScrollSelectedGroup can go no further, as when the items
					// image is not built yet or the item is taller than the area.
					int previousFirstIndex;
					do
					{
						previousFirstIndex = this.firstVisibleIndex;
						this.ScrollSelectedGroup(false);
					}
					while (this.firstVisibleIndex != previousFirstIndex && (item.bounds.Bottom - this.scrollBias) > groupRectangle.Height);
				}
			}
		}

		#endregion

		#region OnPaintBackground

		/// <summary>
		/// No background is painted here; all painting is left to OnPaint.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Description("Override of Control default behaviour to stop flicker.")]
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}

		#endregion

		#region OnFontChanged

		protected override void OnFontChanged(EventArgs e)
		{
			base.OnFontChanged(e);
			// Both flags are set, as in OnResize and OnRightToLeftChanged; the Font and color
			// setters pass false as the second flag.
			this.ClearCachedImages(true, true);
		}

		#endregion

		#region OnPaint

		/// <summary>
		/// Operates the <see cref="Control.Paint"/> event.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e) 
		{
			// All painting goes through RenderButtonBar using the Graphics of the paint event.
			this.RenderButtonBar(e.Graphics);
		}

		#endregion

		#region WndProc

		/// <summary>
		/// Windows message sent when the system theme changes.
		/// </summary>
		private const int WM_THEMECHANGED = 0x031A;

		protected override void WndProc(ref Message m)
		{
			base.WndProc(ref m);
			// The base handles the message first. Then the bar repaints so themed scroll arrows
			// pick up the new theme.
			if (m.Msg == WM_THEMECHANGED)
			{
				this.Invalidate();
			}
		}

		#endregion

		#region OnResize

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			// lastWidth and lastHeight filter out resize events that do not change the size, so
			// the cached images are kept in that case.
			if (this.lastWidth != this.Width || this.lastHeight != this.Height)
			{
				this.ClearCachedImages(true, true);
				this.lastWidth = this.Width;
				this.lastHeight = this.Height;
			}
		}

		#endregion

		#region OnRightToLeftChanged

		protected override void OnRightToLeftChanged(EventArgs e)
		{
			base.OnRightToLeftChanged(e);
			this.ClearCachedImages(true, true);
		}

		#endregion

		#region OnMouseWheel

		/// <summary>
		/// Selects a neighbouring group when Control is held, otherwise scrolls the items of the selected group.
		/// </summary>
		/// <param name="e">The event values</param>
		protected override void OnMouseWheel(MouseEventArgs e)
		{
			try
			{
				base.OnMouseWheel (e);
				int groupStep = 0;
				int itemStep = 0;

				if (this.groupCollection.Count == 0)
				{
					return;
				}

				// Control chooses between stepping groups and scrolling items. A step of -1 means
				// backward: the earlier group, or scrolling up.
				if ((ModifierKeys & Keys.Control) == Keys.Control)
				{
					groupStep = -1;
				}
				else
				{
					itemStep = -1;
				}

				// Wheel down (negative Delta) flips the step forward. A Delta of 0 is treated like
				// wheel up.
				if (e.Delta < 0)
				{
					groupStep = groupStep * -1;
					itemStep = itemStep * -1;
				}

				if (groupStep != 0)
				{
					Group[] groups;
					if (groupStep > 0)
					{
						groups = this.GetVisibleGroupsAfter(this.selectedGroupIndex);
					}
					else
					{
						// The groups before the selected one are reversed so the loop tries the
						// nearest group first.
						groups = this.GetVisibleGroupsBefore(this.selectedGroupIndex);
						Array.Reverse(groups);
					}
					
					if (groups.Length > 0)
					{
						// The first enabled group in that direction is selected; disabled groups
						// are skipped.
						foreach (Group g in groups)
						{
							if (g != null && g.Enabled)
							{
								g.Selected = true;
								break;
							}
						}
					}
				}

				if (itemStep != 0)
				{
					if (this.SelectedGroup.items.Count > 0)
					{
						// After scrolling, a synthetic MouseMove updates the hover state for the
						// items now under the pointer. Any exception in the wheel handling is
						// swallowed by the empty catch.
						this.ScrollSelectedGroup((itemStep < 0));
						this.HandleMouseAction(MouseAction.MouseMove, e);
					}
				}
			}
			catch
			{
			}
		}

		#endregion
		
		#region OnMouseMove

		/// <summary>
		/// Passes the mouse move to the mouse handling.
		/// </summary>
		/// <param name="e">The values of the event.</param>
		protected override void OnMouseMove(MouseEventArgs e) 
		{
			base.OnMouseMove (e);
			this.HandleMouseAction(MouseAction.MouseMove, e);
		}

		#endregion

		#region OnMouseDown

        /// <summary>
        /// Passes the mouse press to the mouse handling and takes the focus.
        /// </summary>
        /// <param name="e">The values of the event.</param>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);
			this.HandleMouseAction(MouseAction.MouseDown, e);
			// The mouse action is handled before focus is taken; a failure to take focus is
			// ignored.
			try
			{
				this.Focus();
			}
			catch
			{
			}
		}

		#endregion

		#region OnMouseUp

        /// <summary>
        /// Passes the mouse release to the mouse handling.
        /// </summary>
        /// <param name="e">The values of the event.</param>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			this.HandleMouseAction(MouseAction.MouseUp, e);
		}	

		#endregion

		#region OnMouseEnter

        /// <summary>
        /// All processing for when the mouse enters this component.
        /// </summary>
        /// <param name="e">The values of the event.</param>
		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter (e);
			// -1 in both hover indexes means nothing under the pointer is hovered yet.
			this.hoverGroupIndex = -1;
			this.hoverItemIndex = -1;
		}
		#endregion

		#region OnMouseLeave

        /// <summary>
        /// All processing for when the mouse leaves this component.
        /// </summary>
        /// <param name="e">The values of the event.</param>
		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave (e);
			this.SetToolTipText("");

			// A hovered item is reset and the selected group is re-rendered so its hover look is
			// removed from the back buffer.
			if (this.hoverItemIndex > -1)
			{
				this.ResetItemMouseOver();
				this.RenderGroup(this.groupCollection[this.selectedGroupIndex]);
			}

			// With a hovered group, ClearGroupHover does the redraw; otherwise RefreshDisplay does
			// it.
			if (this.hoverGroupIndex > -1)
			{
				this.ClearGroupHover(true);
			}
			else
			{
				this.RefreshDisplay();
			}

			// Stopping scrollRepeatTimer ends repeated scrolling that a held arrow may have
			// started.
			this.scrollRepeatTimer.Enabled = false;
		}
		#endregion

		#region OnDragOver

		/// <summary>
		/// Drives auto-scroll, delayed group selection and the insertion mark while something is
		/// dragged over the bar. insertionMarkY holds the Y of the mark drawn last time, and 0
		/// means no mark is on screen.
		/// </summary>
		protected override void OnDragOver(DragEventArgs e)
		{
			// Drag coordinates arrive in screen space and are turned into client coordinates for
			// every hit test below.
			Point point = this.PointToClient(new Point(e.X, e.Y));
			DragEventArgs dragEventArgs = new DragEventArgs(e.Data, e.KeyState, point.X, point.Y, e.AllowedEffect, e.Effect);
			object hititem = this.FindHitObject(point.X, point.Y, false);
			int offsetTo = 0;
			bool nearStart = false;
			bool nearEnd = false;
			// The insertion mark is drawn straight onto the screen through this Graphics, which is
			// disposed on each return path.
			Graphics g = this.CreateGraphics();
			Rectangle groupRect = this.GetScrollAreaBounds(false);
			Group group = this.SelectedGroup;
			// A bar without groups has nothing to scroll, select or mark.
			if (group == null) { g.Dispose(); return; }
			bool isNonGroupDrag = !e.Data.GetDataPresent(typeof(Group));

			// The bottom 10 pixels of the item area scroll down one step per drag-over event. The
			// 10 pixels just below the selected header scroll up. Each scroll returns without
			// drawing a mark.
			if (point.Y > groupRect.Bottom - 10 && point.Y <= groupRect.Bottom)
			{
				if (this.CanScrollGroup(group, false))
				{
					g.Dispose();
					this.ScrollSelectedGroup(false);
					return;
				}
			}
			
			if (point.Y > group.cachedBounds.Bottom && point.Y <= group.cachedBounds.Bottom + 10)
			{
				if (this.CanScrollGroup(group, true))
				{
					g.Dispose();
					this.ScrollSelectedGroup(true);
					return;
				}
			}

			if (hititem != null)
			{
				if (hititem is Group)
				{
					Group hitgroup = (Group)hititem;

					// Header selection and the insertion mark run only when a groupDragOver
					// handler is attached.
					if (this.groupDragOver != null)
					{
						if (hitgroup.cachedBounds.Contains(point))
						{
							// A disabled group refuses selection, so hovering over it selects nothing.
							if (!hitgroup.isActionGroup && hitgroup.Enabled)
							{
								// A dragTimerTick of 0 means hovering has not started. After more
								// than 800 ms over the header, the group is selected and the timer
								// is reset to 0.
								if (hitgroup.dragTimerTick == 0)
								{
									hitgroup.dragTimerTick = Environment.TickCount;
								}

								if ((Environment.TickCount - hitgroup.dragTimerTick) > 800)
								{
									hitgroup.dragTimerTick = 0;
									hitgroup.Selected = true;
								}
								
							}
						}
						else if (isNonGroupDrag)
						{
							if (hitgroup.items.Count > 0)
							{
								Item firstItem = hitgroup.items[0];
								Item lastItem = hitgroup.items[hitgroup.items.Count - 1];
								Item itemAbove = null;

								try
								{
									// Looks for the item just above the pointer, DrawingIndent + 1
									// pixels up. A hit that is not an Item throws on the cast and
									// leaves itemAbove null.
									itemAbove = (Item)this.FindHitObject(point.X, point.Y - this.defaults.DrawingIndent - 1, true);
								}
								catch
								{
								}

								if (itemAbove != null)
								{
									// The line sits below that item: area top + item bottom -
									// scrollBias + half the indent. Example: 60 + 120 - 40 + 2 =
									// 142.
									offsetTo = groupRect.Top + itemAbove.bounds.Bottom - this.scrollBias + (this.defaults.DrawingIndent/2);
								}
								else
								{
									offsetTo = point.Y;
								}

								// At or past the last item, the line snaps below the last item and
								// nearEnd drops the lower arrowheads.
								if (itemAbove == lastItem || point.Y > (hitgroup.cachedBounds.Bottom + this.defaults.DrawingGap) + (lastItem.bounds.Bottom - this.scrollBias))
								{
									offsetTo = (hitgroup.cachedBounds.Bottom + this.defaults.DrawingGap) + (lastItem.bounds.Bottom - this.scrollBias);
									nearEnd = true;
								}

								// Above the first item, the line snaps to the start of the items
								// and nearStart drops the upper arrowheads. With DrawingGap 0, it
								// is pushed down by DrawingIndent.
								if (itemAbove == null)
								{
									if (point.Y < (hitgroup.cachedBounds.Bottom + this.defaults.DrawingGap) + (firstItem.bounds.Bottom - this.scrollBias))
									{
										offsetTo = (hitgroup.cachedBounds.Bottom + this.defaults.DrawingGap) - this.scrollBias;
										if (this.defaults.DrawingGap == 0)
										{
											offsetTo += this.defaults.DrawingIndent;
										}
										nearStart = true;
									}
								}
							}
							else
							{
								// An empty group puts the line just below its header.
								offsetTo = (hitgroup.cachedBounds.Bottom + this.defaults.DrawingGap);
								if (this.defaults.DrawingGap == 0)
								{
									offsetTo += this.defaults.DrawingIndent;
								}
								nearStart = true;
							}
						}

						// When there is a mark, the handler receives the mark's Y in place of the
						// pointer's Y.
						if (offsetTo > 0) point.Y = offsetTo;

						GroupDragEventArgs groupDragEventArgs = new GroupDragEventArgs(hitgroup,new DragEventArgs(e.Data, e.KeyState, point.X, point.Y, e.AllowedEffect, e.Effect));
						this.groupDragOver(this, groupDragEventArgs);
						e.Effect = groupDragEventArgs.Effect;
					}
				}

				// Item targets get the pointer's client coordinates unchanged; offsetTo stays 0,
				// so no mark is drawn.
				if (hititem is Item)
				{
					Item item = (Item)hititem;
					if (this.itemDragOver != null)
					{
						ItemDragEventArgs e1 = new ItemDragEventArgs(item,dragEventArgs);
						
						this.itemDragOver(this, e1);
						e.Effect = e1.Effect;
					}
				}
			}

			// When the mark moves or goes away, the saved 7-row strip from 3 rows above the old
			// mark is drawn back to erase it.
			if (this.insertionMarkY != offsetTo && this.insertionMarkY > 0 && this.insertionMarkBackground != null)
			{
				g.DrawImage(this.insertionMarkBackground, groupRect.X, this.insertionMarkY - 3);
				this.insertionMarkBackground.Dispose();
				this.insertionMarkBackground = null;
				
			}
			
			// Before drawing a new mark, the same 7-row strip is saved from the back buffer so it
			// can be restored later.
			if (this.insertionMarkY != offsetTo && offsetTo > 0)
			{
				this.insertionMarkBackground = new Bitmap(groupRect.Width, 7);
				Graphics g1 = Graphics.FromImage(this.insertionMarkBackground);
				g1.DrawImage(this.backBuffer, 0, 0, new Rectangle(groupRect.X, offsetTo - 3, groupRect.Width, 7), GraphicsUnit.Pixel);
				g1.Dispose();
				g1 = null;

				int maxValue = groupRect.Right;

				// When the arrows sit beside headers and the mark's Y falls within either arrow's
				// height, the line is shortened by the arrow width.
				if (!this.defaults.GetScrollArrowOnItemArea())
				{
					if (offsetTo >= this.downArrowBounds.Top && offsetTo <= this.downArrowBounds.Bottom || offsetTo >= this.upArrowBounds.Top && offsetTo <= this.upArrowBounds.Bottom)
					{
						maxValue = maxValue - this.downArrowBounds.Width;
					}
				}

				Pen pen = new Pen(SystemColors.WindowText,1);
				g.DrawLine(pen, groupRect.X, offsetTo,  maxValue - 1, offsetTo);
				
				// Each arrowhead is three lines per side. They start 1 to 3 pixels above the line
				// and meet it 5 pixels in from each end. The next loop does the same from below.
				if (!nearStart)
				{
					for (int i=1; i < 4; i++)
					{
						g.DrawLine(pen, groupRect.X, offsetTo - i, groupRect.X + 5, offsetTo);
						g.DrawLine(pen, maxValue - 1, offsetTo - i,  maxValue - 5 - 1, offsetTo);
					}
				}

				if (!nearEnd)
				{
					for (int i=1; i < 4; i++)
					{
						g.DrawLine(pen, groupRect.X, offsetTo + i, groupRect.X + 5, offsetTo);
						g.DrawLine(pen, maxValue - 1, offsetTo + i,  maxValue - 5 - 1, offsetTo);
					}
				}

				pen.Dispose();
				pen = null;

			}

			// The new position is remembered, with 0 when no mark is on screen, so the next event
			// can restore or skip the strip.
			this.insertionMarkY = offsetTo;

			g.Dispose();
			g = null;
		}
		#endregion

		#region OnDragDrop

		/// <summary>
		/// Raises the group or item drag event for the dropped position.
		/// </summary>
		protected override void OnDragDrop(DragEventArgs e)
		{
			Point point = this.PointToClient(new Point(e.X, e.Y));
			DragEventArgs dragEventArgs = new DragEventArgs(e.Data, e.KeyState, point.X, point.Y, e.AllowedEffect, e.Effect);
			// The drop is tested with HitTest, and handlers get the pointer's position, not the
			// insertion-mark Y used while dragging.
			object hititem = this.HitTest(point.X, point.Y);
				
			if (hititem != null)
			{
				if (hititem is Group)
				{
					Group group = (Group)hititem;

					if (this.groupDragDrop != null)
					{
						GroupDragEventArgs groupDragEventArgs = new GroupDragEventArgs(group,dragEventArgs);
						this.groupDragDrop(this, groupDragEventArgs);
						e.Effect = groupDragEventArgs.Effect;
					}
				}

				if (hititem is Item)
				{
					Item item = (Item)hititem;

					if (this.itemDragDrop != null)
					{
						ItemDragEventArgs itemDragEventArgs = new ItemDragEventArgs(item,dragEventArgs);
						this.itemDragDrop(this, itemDragEventArgs);
						e.Effect = itemDragEventArgs.Effect;
					}
				}
			}
		}
		#endregion

		#endregion
		
		#region DESIGNER OVERRIDES
		
		#region BackColor

		#region BackColor

		[Category("Appearance")]
		[Description("Gets or sets the default background color for Group item areas.")]
		public override Color BackColor
		{
			get
			{
				return this.backColor;
			}
			// The value is stored both in backColor and in the base property, then the cached
			// images are cleared so the new color shows.
			set
			{
				this.backColor = value;
				base.BackColor = value;
				this.ClearCachedImages(true,true);
			}
		}
		#endregion

		#region ResetBackColor
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void ResetBackColor()
		{
			this.BackColor = this.defaults.BackColor;
		}
		#endregion

		#region ShouldSerializeBackColor
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeBackColor()
		{
			// Saved only when the value differs from the defaults.
			return (this.backColor != this.defaults.BackColor);
		}
		#endregion

		#endregion

		#region BackgroundImage

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override Image BackgroundImage
		{
			get
			{
				// Always returns null and ignores sets; groups paint their own background images
				// instead.
				return null;
			}
			set
			{
			}
		}

		#endregion

		#region ContextMenu

		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override ContextMenu ContextMenu
		{
			get
			{
				return null;
			}
			set
			{
			}
		}

		#endregion

		#region Cursor

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override Cursor Cursor
		{
			get
			{
				return base.Cursor;
			}
			// Sets are ignored, so the base cursor stays in effect.
			set
			{
			}
		}

		#endregion

		#region Font

        [Description("Gets or sets the default font used for Groups and Items.")]
        [Category("Appearance")]
		public override Font Font
		{
			get
			{
				return base.Font;
			}
			set
			{
				// The group and item fonts follow the new font only when they were null or equal
				// to the old base font; custom fonts are kept. Both checks run before base.Font
				// changes, so they compare against the old font.
				bool isDefault = TextUtilities.FontsEqual(this.groupFont, base.Font) || this.groupFont == null;
				bool isDefault2 = TextUtilities.FontsEqual(this.itemFont, base.Font) || this.itemFont == null;
				base.Font = value;
				if (isDefault) this.groupFont = base.Font;
				if (isDefault2) this.itemFont = base.Font;
				this.ClearCachedImages(true,false);
			}
		}

		#endregion
		
		#region ForeColor
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override Color ForeColor
		{
			get
			{
				return base.ForeColor;
			}
			// Sets are ignored, as for Text below.
			set
			{
			}
		}
		#endregion
		
		#region Text
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Bindable(false)]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
			}
		}
		#endregion

		#endregion
		
		#region GROUP COLORS

		#region BackColor

		[RefreshProperties(RefreshProperties.All)]
		[Description("Gets or sets the background color for groups.")]
		[Category("Appearance - Groups")]
		public Color GroupBackColor
		{
			get
			{
				return this.groupBackColor;
			}
			set
			{
				// Dependent colors that still equal the old group color take the new value, so
				// colors never set apart follow the group color. The checks run before
				// groupBackColor changes, so they compare against the old value.
				if (this.groupBackColor != value)
				{
					// This goes through the GroupBackColorTo property, so the down, hover and
					// flash fade-to colors that match are passed on too.
					if (this.groupBackColorTo == this.groupBackColor) this.GroupBackColorTo = value;
					
					if (this.groupDownBackColor == this.groupBackColor) this.groupDownBackColor = value;
					if (this.groupHoverBackColor == this.groupBackColor) this.groupHoverBackColor = value;
					if (this.groupFlashBackColor == this.groupBackColor) this.groupFlashBackColor = value;
					if (this.scrollBackColor == this.groupBackColor) this.scrollBackColor = value;
					if (this.scrollBackColorTo == this.groupBackColor) this.scrollBackColorTo = value;
					this.groupBackColor = value;
					this.ClearCachedImages(true,false);
				}
			}
		}

		#region ResetGroupBackColor
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupBackColor()
		{
			this.GroupBackColor = this.defaults.GroupBackColor;
		}
		#endregion

		#region ShouldSerializeGroupBackColor
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupBackColor()
		{
			return (this.groupBackColor != this.defaults.GroupBackColor);
		}
		#endregion

		#endregion

		#region BackColorTo

		#region GroupBackColorTo

		[RefreshProperties(RefreshProperties.All)]
		[Description("Gets or sets the background fade-to color for groups.")]
		[Category("Appearance - Groups")]
		public Color GroupBackColorTo
		{
			get
			{
				return this.groupBackColorTo;
			}
			set
			{
				if (this.groupBackColorTo != value)
				{
					// Like GroupBackColor: down, hover and flash fade-to colors equal to the old
					// value follow the new one.
					if (this.groupDownBackColorTo == this.groupBackColorTo) this.groupDownBackColorTo = value;
					if (this.groupHoverBackColorTo == this.groupBackColorTo) this.groupHoverBackColorTo = value;
					if (this.groupFlashBackColorTo == this.groupBackColorTo) this.groupFlashBackColorTo = value;
					this.groupBackColorTo = value;
					this.ClearCachedImages(true,false);
				}
			}
		}
		#endregion

		#region ResetGroupBackColorTo
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupBackColorTo()
		{
			// Resetting copies the base group color, which gives a flat fill.
			this.GroupBackColorTo = this.groupBackColor;
		}
		#endregion

		#region ShouldSerializeGroupBackColorTo
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupBackColorTo()
		{
			// A fade-to color equal to the base group color is not saved.
			return (this.groupBackColorTo != this.groupBackColor);
		}
		#endregion

		#endregion

		#region GroupBackFillStyle
		
		[DefaultValue(FillStyle.Solid)]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(FillStyleEditor), typeof(UITypeEditor))]
		[Description("Gets or sets the background fill style for groups.")]
		[Category("Appearance - Groups")]
		public FillStyle GroupBackFillStyle
		{
			get
			{
				return this.groupBackFillStyle;
			}
			set
			{
				if (this.groupBackFillStyle != value)
				{
					// Down, hover and flash fill styles that still match the old style follow the
					// new one.
					if (this.groupDownBackFillStyle == this.groupBackFillStyle) this.groupDownBackFillStyle = value;
					if (this.groupHoverBackFillStyle == this.groupBackFillStyle) this.groupHoverBackFillStyle = value;
					if (this.groupFlashBackFillStyle == this.groupBackFillStyle) this.groupFlashBackFillStyle = value;
					this.groupBackFillStyle = value;
					this.ClearCachedImages(true,false);
				}
			}
		}

		#endregion

		#region GroupForeColor

		[RefreshProperties(RefreshProperties.All)]
		[Description("Gets or sets the foreground color for groups.")]
		[Category("Appearance - Groups")]
		public Color GroupForeColor
		{
			get
			{
				return this.groupForeColor;
			}
			set
			{
				if (this.groupForeColor != value)
				{
					// Down, hover and flash text colors and the scroll arrow color follow the new
					// color while they still match the old one.
					if (this.groupDownForeColor == this.groupForeColor) this.groupDownForeColor = value;
					if (this.groupHoverForeColor == this.groupForeColor) this.groupHoverForeColor = value;
					if (this.groupFlashForeColor == this.groupForeColor) this.groupFlashForeColor = value;
					if (this.scrollForeColor == this.groupForeColor) this.scrollForeColor = value;
					this.groupForeColor = value;
					this.ClearCachedImages(true,false);
				}
			}
		}
		#region ResetGroupForeColor
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupForeColor()
		{
			this.GroupForeColor = this.defaults.GroupForeColor;	
		}
		#endregion

		#region ShouldSerializeGroupForeColor
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupForeColor()
		{
			return (this.groupForeColor != this.defaults.GroupForeColor);
		}
		#endregion

		#endregion

		#region GroupDownBackColor
		[Description("Gets or sets the background color for groups when the mouse is held down on them.")]
		[Category("Appearance - Groups")]
		public Color GroupDownBackColor
		{
			get
			{
				// Reads and writes groupDownBackColor, and defaults to the group
				// background color.
				return this.groupDownBackColor;
			}
			set
			{
				// Unlike GroupBackColor, setting this passes the value on to no other color.
				if (this.groupDownBackColor != value)
				{
					this.groupDownBackColor = value;
					this.ClearCachedImages(true,false);
				}
			}
		}
		#region ResetGroupDownBackColor
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGroupDownBackColor()
		{
			// Reset follows the current group background color, not a fixed default.
			this.GroupDownBackColor = this.groupBackColor;
		}
		#endregion

		#region ShouldSerializeGroupDownBackColor
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGroupDownBackColor()
		{
			// Saved only when it differs from the group background color.
			return (this.GroupDownBackColor != this.groupBackColor);
		}
        #endregion
		#endregion
		#endregion
	}
	#endregion
}
