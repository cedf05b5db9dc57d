/*
 * Paints a sidebar of collapsible groups into an off-screen back buffer, and animates switching
 * between groups and scrolling within one. RenderButtonBar recomputes the header height and fills
 * the selected group's area. It then draws the headers above and below that area through
 * PaintGroup, builds the selected group's items image with BuildGroupImage and PaintItem, and
 * copies the back buffer to the target. PaintGroup and PaintItem record the last drawn state on
 * each header or item and skip redrawing unless forced; PaintGroup also stores each header's
 * rectangle in cachedBounds. SlideToGroup and ScrollSelectedGroup draw their animations straight
 * to the screen from those bounds, the back buffer and the items images, then call
 * ClearCachedImages. GetGroupBounds derives the area between headers from the count of visible
 * groups before and after an index.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;
using System.Xml;

namespace GallaVio.Windows.Controls
{
    public sealed partial class ButtonBar : Control
    {
        // Access to SlideToGroup must ALWAYS be done from the main thread.
        internal void SlideToGroup(int index, int previousIndex)
        {
            // Scroll state is reset before any early exit, so the newly selected group always
            // starts at its first item, whatever position the previous group was scrolled to.
            scrollBias = 0;
            firstVisibleIndex = 0;

            // Without smooth sliding, or with either index outside the collection, there is nothing
            // to animate and only the cached images are dropped so the next paint rebuilds them.
            if (!smoothSlide || previousIndex < 0 || index < 0 || index >= groupCollection.Count || previousIndex >= groupCollection.Count)
            {
                // Clearing the cached images is the only work done in this case; no animation is
                // drawn.
                ClearCachedImages(true, false);
                return;
            }

            // Every path out of the try ends in the finally's ClearCachedImages(true, false). That
            // includes a missing back buffer and an exception while capturing or drawing.
            try
            {
                // The animation frames go through a Graphics created for the control itself, not
                // the back buffer, so they reach the screen while this method runs.
                Graphics g = this.CreateGraphics();
                Group grp, previousGroup;

                grp = this.groupCollection[index];
                previousGroup = this.groupCollection[previousIndex];

                // The first rectangle is the area below the selected header, including its inner
                // border. The second is that area inset by SecondaryDrawingDistance on each side,
                // where items are placed (see GetGroupBounds).
                Rectangle areaBounds = GetScrollAreaBounds(true);
                Rectangle itemsBounds = GetScrollAreaBounds(false);
                Rectangle groupBounds;
                Brush fillBrush = null;
                int borderDistance = defaults.PrimaryDrawingDistance;

                // A later group was chosen. The animated strip starts at the previous header's
                // bottom and ends at the new header's bottom, so it holds the previous group's
                // content and every header up to the new one. For example, previous bottom 50 and
                // new bottom 170 give a strip at y 50 with height 120. DrawScrollAnimation then
                // receives the distance between the two header tops (30 to 150 gives 120) and the
                // start y 30.
                if (index > previousIndex) //scroll it upwards..
                {
                    // New bound for the grouped header buttons.
                    groupBounds = new Rectangle(0, previousGroup.cachedBounds.Bottom, this.Width, grp.cachedBounds.Bottom - previousGroup.cachedBounds.Bottom);

                    // Prepare a bitmap which should hold images for the groupheaders.
                    Bitmap groupsImage = new Bitmap(this.Width, grp.cachedBounds.Top + itemsBounds.Height);

                    // Create a graphics object for the new temporary bitmap.
                    Graphics bg = Graphics.FromImage(groupsImage);
                    
                    // If there is no background yet, the cached images are rebuilt.
                    if (backBuffer == null)
                    {
                        // Without a back buffer nothing can be copied into the strip, so the
                        // animation is skipped and only the caches are cleared.
                        bg.Dispose();
                        ClearCachedImages(true, false);
                    }
                    else
                    {   
                        // Draw the background to the new temporary image.
                        bg.DrawImage(backBuffer, 0, 0, groupBounds, GraphicsUnit.Pixel);

                        // Draw the hosted control of the previous group if there is one.
                        if (previousGroup.childControl != null)
                        {
                            // The back-buffer strip has been copied to y 0 of the temporary image.
                            // The hosted control's pixels are captured from its window and drawn
                            // over it at the same origin, so the snapshot moves with the strip
                            // instead of the live window.
                            Bitmap childImage = GraphicsHelper.CaptureWindow(previousGroup.childControl.Handle, new Rectangle(0, 0, previousGroup.childControl.Width, previousGroup.childControl.Height));
                            bg.DrawImage(childImage, 0, 0);
                            childImage.Dispose();

                            // Once captured, the control is hidden so its window does not cover
                            // the animation. The new header is then painted at the strip's bottom
                            // (strip height minus groupHeight). With forcing off, that paint is
                            // skipped when the header's recorded state is already Normal; when it
                            // does draw, it stores the strip-relative rectangle in cachedBounds.
                            previousGroup.childControl.Visible = false;
                        }

                        // Draw the header of the group to be selected.
                        PaintGroup(bg, grp, groupBounds.Height - this.groupHeight, ItemState.Normal, false);

                        // In case the to-be-selected group doesn't have a control being responsible for
                        // rendering it's data, then we should draw it manually.
                        if (grp.childControl == null)
                        {
                            // Setup the background fill brush.
                            if (grp.BackgroundImage != null)
                                fillBrush = new TextureBrush(grp.BackgroundImage, WrapMode.Tile);
                            else if (grp.backColor != Color.Empty && grp.backColor != Color.Transparent)
                                GraphicsHelper.FillGradient(bg, new Rectangle(areaBounds.X, groupBounds.Height, areaBounds.Width, itemsBounds.Height), grp.backFillStyle, grp.backColor, grp.backColorTo);
                            else
                                GraphicsHelper.FillGradient(bg, new Rectangle(areaBounds.X, groupBounds.Height, areaBounds.Width, itemsBounds.Height), backFillStyle, backColor, backColorTo);
                            // Draw the background fill brush.
                            if (fillBrush != null)
                            {
                                // Below the strip, the temporary image holds one screen of the new
                                // group's items area, starting at y equal to the strip height.
                                // This fill and the gradients above use the same priority as
                                // RenderButtonBar.
                                bg.FillRectangle(fillBrush, new Rectangle(areaBounds.X, groupBounds.Height, areaBounds.Width, itemsBounds.Height));
                                fillBrush.Dispose();
                            }

                            // Only the first itemsBounds.Height rows of the items image are
                            // copied, which is what shows at scroll offset 0. The destination is
                            // shifted down by the gap between the draw-area top and the item-area
                            // top.
                            if (grp.groupImage != null)
                                bg.DrawImage(grp.groupImage, 
                                    new Rectangle(itemsBounds.X, groupBounds.Height + (itemsBounds.Y - areaBounds.Y), 
                                        grp.groupImage.Width, itemsBounds.Height),
                                        new Rectangle(0,0,grp.groupImage.Width, itemsBounds.Height), GraphicsUnit.Pixel);

                        }
                        else
                            using (SolidBrush childBrush = new SolidBrush(grp.childControl.BackColor)) bg.FillRectangle(childBrush, new Rectangle(areaBounds.X, groupBounds.Height, areaBounds.Width, itemsBounds.Height));

                        // Clean-up GDI objects.
                        bg.Dispose();

                        // Blit the group buttons
                        DrawScrollAnimation(g, groupBounds,
                            groupsImage, null,
                            grp.cachedBounds.Top - previousGroup.cachedBounds.Top, previousGroup.cachedBounds.Top,
                            Rectangle.Empty, null, FillStyle.Solid, Color.Empty, Color.Empty, false);
                    }
                    // The strip bitmap is disposed on both paths, whether or not the animation
                    // ran.
                    groupsImage.Dispose();
                }
                else //scroll it downwards..
                {
                    // An earlier group was chosen, so the headers between it and the previous
                    // group slide down. The strip's lower edge is the top of the first visible
                    // header after the previous group, or the control height when the previous
                    // group is the last visible one.
                    Group[] nextVisibleGroups = GetVisibleGroupsAfter(previousIndex);
                    int newTop;
                    
                    if (nextVisibleGroups.Length == 0)
                        newTop = this.Height;
                    else
                        newTop = nextVisibleGroups[0].cachedBounds.Top;

                    // The strip spans from the new header's bottom to that edge, inset by the
                    // border on both sides. For example, header bottom 60, edge 400, width 200 and
                    // border 2 give (2, 60, 196, 340).
                    groupBounds = new Rectangle(
                        borderDistance, 
                        grp.cachedBounds.Bottom, 
                        this.Width - 2 * borderDistance,
                        newTop - grp.cachedBounds.Bottom);

                    Bitmap groupsImage = new Bitmap(groupBounds.Width, groupBounds.Height);
                    Graphics bg = Graphics.FromImage(groupsImage);

                    if (backBuffer == null)
                    {
                        bg.Dispose();
                        ClearCachedImages(true, false);
                    }
                    else
                    {
                        // The copied strip is overdrawn with the previous header at its top, then
                        // with a snapshot of its hosted control one header height lower. As in the
                        // upward case, this PaintGroup is skipped if the header is recorded as
                        // Normal; otherwise it stores strip-relative bounds.
                        bg.DrawImage(backBuffer, 0, 0, groupBounds, GraphicsUnit.Pixel);
                        PaintGroup(bg, previousGroup, 0, ItemState.Normal, false);

                        if (previousGroup.childControl != null)
                        {
                            Bitmap childImage = GraphicsHelper.CaptureWindow(previousGroup.childControl.Handle, new Rectangle(0, 0, previousGroup.childControl.Width, previousGroup.childControl.Height));
                            bg.DrawImage(childImage, 0, previousGroup.cachedBounds.Height);
                            childImage.Dispose();

                            // Hidden after capture for the same reason as in the upward branch.
                            previousGroup.childControl.Visible = false;
                        }

                        bg.Dispose();

                        // A second bitmap, one header shorter than the strip, holds the new
                        // group's items area; DrawScrollAnimation receives both images.
                        Bitmap groupsButtonsImage = new Bitmap(groupBounds.Width, groupBounds.Height - this.groupHeight);
                        Graphics itemsGraphics = Graphics.FromImage(groupsButtonsImage);
                        
                        // This is the item area's position relative to the new header's bottom,
                        // used as the destination for the top rows of the items image. For
                        // example, item area x 5 and y 63, with area x 2 and header bottom 60,
                        // give an offset of (3, 3).
                        Rectangle itemOffset = new Rectangle(
                            itemsBounds.X - areaBounds.X,
                            itemsBounds.Y - grp.cachedBounds.Bottom,
                            itemsBounds.Width,
                            itemsBounds.Height);

                        // With a hosted control, only its BackColor fills the items image;
                        // RenderButtonBar later moves the control over the area and shows it.
                        if (grp.childControl == null)
                        {
                            if (grp.BackgroundImage != null)
                                fillBrush = new TextureBrush(grp.BackgroundImage, WrapMode.Tile);
                            else if (grp.backColor != Color.Empty && grp.backColor != Color.Transparent)
                                GraphicsHelper.FillGradient(itemsGraphics, new Rectangle(0, 0, groupsButtonsImage.Width, groupsButtonsImage.Height), grp.backFillStyle, grp.backColor, grp.backColorTo);
                            else
                                GraphicsHelper.FillGradient(itemsGraphics, new Rectangle(0, 0, groupsButtonsImage.Width, groupsButtonsImage.Height), backFillStyle, backColor, backColorTo);

                            if (fillBrush != null)
                            {
                                itemsGraphics.FillRectangle(fillBrush, 0, 0, groupsButtonsImage.Width, groupsButtonsImage.Height);
                                fillBrush.Dispose();
                            }

                            if (grp.groupImage != null)
                                itemsGraphics.DrawImage(grp.groupImage, 
                                    itemOffset, 
                                    0, 0, 
                                    itemOffset.Width, itemOffset.Height, 
                                    GraphicsUnit.Pixel);
                        }
                        else
                            using (SolidBrush childBrush = new SolidBrush(grp.childControl.BackColor)) itemsGraphics.FillRectangle(childBrush, 
                                new Rectangle(0, 0, groupsButtonsImage.Width, groupsButtonsImage.Height));

                        itemsGraphics.Dispose();

                        // The distance is the full strip height, starting from the strip's top.
                        DrawScrollAnimation(g, groupBounds, groupsImage, groupsButtonsImage, groupBounds.Height, groupBounds.Top, Rectangle.Empty, null, FillStyle.Solid, Color.Empty, Color.Empty, false);

                        groupsButtonsImage.Dispose();

                        // move the following group and the scroll arrow to their new location.
                        if (defaults.GetScrollArrowAlwaysVisible())
                        {
                            // With arrows always visible, the first visible header after the new
                            // group and the up arrow move down by the strip height, less that
                            // header's height and two DrawingInset, and the arrow is redrawn
                            // there. For example, strip 340, header 24 and inset 1 give 314.
                            Group[] followingGroups = this.GetVisibleGroupsAfter(index);
                            int groupsHeight = groupBounds.Height - followingGroups[0].cachedBounds.Height - 2 * defaults.DrawingInset;

                            followingGroups[0].cachedBounds.Y += groupsHeight;
                            upArrowBounds.Y += groupsHeight;

                            DrawScrollArrow(g, false, false, false);
                        }
                    }
                    groupsImage.Dispose();
                }

                g.Dispose();
            }
            finally
            {
                ClearCachedImages(true, false);
            }
        }

        /// <summary>
        /// Scrolls the selected group's items by exactly one item. It moves firstVisibleIndex, sets
        /// scrollBias from the new first item's top and animates the change on screen when
        /// smoothSlide is set. It then clears cached images, redraws the scroll arrow and raises
        /// groupScrolled. Each early return leaves all state untouched.
        /// </summary>
        internal void ScrollSelectedGroup(bool up)
        {
            ButtonBar.Item newFirstItem = null;

            //temporarily save the current group for later use/reference
            Group grp = this.SelectedGroup;
            Rectangle groupSize;

            if(up) // scroll upwards...
            {
                // Nothing can scroll above the first item.
                if(firstVisibleIndex <= 0)
                    return;

                newFirstItem = SelectedGroup.items[firstVisibleIndex-1];
            }
            else // scroll downwards...
            {
                // Scrolling down needs an items image and stops at the last item. The check below
                // also stops it once the visible area reaches the image's bottom, for example
                // scrollBias 100 and area height 300 against an image 400 high.
                if (firstVisibleIndex >= SelectedGroup.items.Count-1 || SelectedGroup.groupImage == null)
                    return;

                // The next item becomes the candidate first item, but nothing is changed until the
                // height check below passes.
                newFirstItem = SelectedGroup.items[firstVisibleIndex+1];

                groupSize = GetGroupBounds(selectedGroupIndex, false);
                if (scrollBias + groupSize.Height >= SelectedGroup.groupImage.Height)
                    return;
            }

            int oldScrollOffset = this.scrollBias;

            if(up)
            {
                firstVisibleIndex--;
                // scrollBias is a pixel offset into the items image, so the new first item lands
                // DrawingGap below the area's top. For example, item top 90 and gap 4 give 86;
                // both directions use the same formula.
                scrollBias = newFirstItem.bounds.Top - defaults.DrawingGap;
            }
            else
            {
                firstVisibleIndex++;

                scrollBias = newFirstItem.bounds.Top - defaults.DrawingGap;
            }

            // Draws straight onto the window; the back buffer is not updated here.
            Graphics g = Graphics.FromHwnd(this.Handle);
            // The scroll position is now updated..
            // now we should repaint the entire thing manually.
            if(smoothSlide)
            {         

                Brush fillBrush = null;

                FillStyle fillStyle = FillStyle.Solid;
                Color fillColor1 = Color.Empty, fillColor2 = Color.Empty;
                
                // Exactly one of fillBrush or the gradient settings is meaningful. Both are passed
                // to DrawScrollAnimation, chosen with the same priority as RenderButtonBar.
                if(grp.BackgroundImage != null)
                    fillBrush = new TextureBrush(grp.BackgroundImage, WrapMode.Tile);
                else if(grp.backColor != Color.Empty && grp.backColor != Color.Transparent)
                {
                    fillStyle = grp.backFillStyle;
                    fillColor1 = grp.backColor;
                    fillColor2 = grp.backColorTo;
                }
                else
                {
                    fillStyle = backFillStyle;
                    fillColor1 = backColor;
                    fillColor2 = backColorTo;
                }  

                if(up)
                {
                    // The distance is the new offset minus the old one, negative when scrolling
                    // up. For example, going from 86 to 40 passes -46, and going from 40 to 86 in
                    // the other branch passes 46; the old offset is passed as the start.
                    DrawScrollAnimation(g, GetScrollAreaBounds(false), 
                        grp.groupImage, null, 
                        -(oldScrollOffset - scrollBias), 
                        oldScrollOffset, 
                        GetScrollAreaBounds(true), fillBrush, fillStyle, fillColor1, fillColor2, true);
                }
                else
                {
                    DrawScrollAnimation(g, GetScrollAreaBounds(false), 
                        grp.groupImage, null, 
                        scrollBias - oldScrollOffset, 
                        oldScrollOffset, 
                        GetScrollAreaBounds(true), fillBrush, fillStyle, fillColor1, fillColor2, true);
                }

                if(fillBrush != null)
                    fillBrush.Dispose();


                // A group with a non solid background needs its items image rebuilt.
                if(grp.BackgroundImage != null || (grp.backColor != grp.backColorTo && grp.backFillStyle != FillStyle.Solid)
                    || (grp.Parent.backColor != grp.Parent.BackColorTo && grp.Parent.backFillStyle != FillStyle.Solid))
                {
                    // PaintItem copies the parent's cachedBitmap under transparent items at a
                    // position shifted by scrollBias. An items image drawn over an image or
                    // two-colour gradient background is therefore tied to one scroll offset, so it
                    // is disposed and nulled for BuildGroupImage to rebuild. Uniform backgrounds
                    // keep the image and pass false as the second flag.
                    if(grp.groupImage != null)
                        grp.groupImage.Dispose();
                    grp.groupImage = null;
                    ClearCachedImages(false, true);
                }
                else
                    ClearCachedImages(false, false);
            }
            else
                if(grp.BackgroundImage != null
                    || (grp.backColor != grp.backColorTo && grp.backFillStyle != FillStyle.Solid)
                    || (grp.Parent.backColor != grp.Parent.BackColorTo && grp.Parent.backFillStyle != FillStyle.Solid))
                {
                    // Without smooth sliding no animation is drawn, but the cached images are
                    // handled exactly as above.
                    if(grp.groupImage != null)
                        grp.groupImage.Dispose();
                    grp.groupImage = null;
                    ClearCachedImages(false, true);
                }
                else
                    ClearCachedImages(false, false);

            // Should we redraw the scroll arrow?
            if(CanScrollGroup(grp, up))
            {
                // If the group can still scroll this way, the arrow is drawn with its last flag
                // set. Otherwise it is drawn with that flag cleared, and only when arrows stay
                // visible.
                this.DrawScrollArrow(g, up, false, true);
            }
            else if (defaults.GetScrollArrowAlwaysVisible())
            {
                this.DrawScrollArrow(g, up, false, false);
            }

            // Raise the scrolled event
            if (groupScrolled != null)
                groupScrolled(this, new GroupScrollEventArgs(grp, up));
            
            // The event is raised after all drawing, carrying the group and the direction.
            g.Dispose();
        }

        // This is used to extract an attribute named "mName"- if"mName"
        // is not found a specified default value will be returned.
        internal string GetAttributeOrDefault(XmlElement xmlNode, string mName, string defaultValue)
        {
            // The catch returns the default for any failure, such as a null element. An attribute
            // that exists with an empty value returns the empty string, not the default.
            try
            {
                XmlNode attr = xmlNode.Attributes.GetNamedItem(mName);

                if(attr != null)
                    return attr.Value;

                return defaultValue;
            }
            catch
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Always measured for the selected group.
        /// </summary>
        internal Rectangle GetScrollAreaBounds(bool includeSpaceForGroupHeaders)
        {
            return this.GetGroupBounds(selectedGroupIndex, includeSpaceForGroupHeaders);
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Get the area bounds for the area, where the items of a group will be
        /// shown / scrolled.
        /// </summary>
        /// <param name="index">The group index</param>
        /// <param name="includeSpaceForGroupHeaders">Should we return the draw area bounds,
        /// or the client bounds</param>
        internal Rectangle GetGroupBounds(int index, bool includeSpaceForGroupHeaders)
        {
            // The count before includes the group itself, so its own header is counted with those
            // above it. Worked example used below: height 400, border 2, groupHeight 24,
            // DrawingInset 1, SecondaryDrawingDistance 3, two visible groups before (count 3) and
            // one after.
            int groupsBefore = GetVisibleGroupsBefore(index).Length + 1;
            int groupsAfter = GetVisibleGroupsAfter(index).Length;
            int groupsHeight = 0;

            int top = 0;
            int borderDistance = defaults.PrimaryDrawingDistance;

            if (includeSpaceForGroupHeaders)
            {
                // A lone group with its header hidden gets the whole control inside the border.
                if (groupCollection.Count == 1 && !showSingleGroupHeader)
                {
                    groupsHeight = this.Height - 2 * borderDistance;
                    top = borderDistance;
                }
                else
                {
                    // Each header costs groupHeight plus DrawingInset, with one inset given back.
                    // In the example the area is 400 - 4*25 - 4 + 1 = 297 high at top 2 + 3*25 - 1
                    // = 76. It ends at 373, leaving 27 pixels for the one header below and the
                    // bottom border.
                    groupsHeight = (this.Height - (groupsBefore + groupsAfter) * (groupHeight + defaults.DrawingInset) - (2 * borderDistance)) + defaults.DrawingInset;
                    top = borderDistance + (groupsBefore * (groupHeight + defaults.DrawingInset)) - defaults.DrawingInset;
                }

                return new Rectangle(
                    borderDistance,
                    top,
                    this.Width - 2 * borderDistance,
                    groupsHeight);
            }

            // The client variant is the same area inset by SecondaryDrawingDistance on every side.
            if (groupCollection.Count == 1 && !showSingleGroupHeader)
            {
                groupsHeight = this.Height - 2 * (borderDistance + defaults.SecondaryDrawingDistance);
                top = borderDistance + defaults.SecondaryDrawingDistance;
            }
            else
            {
                // In the example this gives 400 - 100 - 2*5 + 1 = 291 high at top 2 + 75 + 3 - 1 =
                // 79, with width Width - 10.
                groupsHeight = (this.Height - (groupsBefore + groupsAfter) * (groupHeight + defaults.DrawingInset) - (2 * (borderDistance + defaults.SecondaryDrawingDistance))) + defaults.DrawingInset;
                top = borderDistance + (groupsBefore * (groupHeight + defaults.DrawingInset)) + defaults.SecondaryDrawingDistance - defaults.DrawingInset;
            }

            return new Rectangle(
                borderDistance + defaults.SecondaryDrawingDistance,
                top,
                this.Width - 2 * (borderDistance + defaults.SecondaryDrawingDistance),
                groupsHeight);
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Returns the estimated size of the items of a group.
        /// </summary>
        /// <param name="group">The group</param>
        internal Rectangle MeasureGroup(Group group)
        {
            // Estimates the items image height from font metrics without laying out any items.
            // BuildGroupImage uses the estimate as a minimum and then corrects it to the real
            // layout.
            int textLines = 1;
            int itemMargin = 0, itemPadding = 0, itemsPadding = 0;

            int itemCount = 0;
            int height = 0;

            // A temporary Graphics from the control is needed only to measure the item font
            // height.
            Graphics gfx = this.CreateGraphics();
            int titleHeight = (int)TextUtilities.MeasureTextHeight(gfx, ItemFont);

            gfx.Dispose();

            // If there are no items in the group, we should just
            // return a zero sized group bounds.
            if (group.items.Count > 0)
            {
                // Get the number of text lines.
                if (group.View == ButtonBarView.LargeIcons)
                    textLines = largeItemMaxLines;
                else
                    textLines = smallItemMaxLines;

                // A line limit of -1 is treated as four lines.
                if (textLines == -1)
                    textLines = 4;
                
                // calculate padding, margins & space
                defaults.GetItemDistances(group, out itemMargin, out itemPadding, out itemsPadding);

                // set item margins.
                itemCount = group.items.Count;

                // Set the calculated height, by
                // The number of text rows.
                height = textLines * titleHeight;

                // Set the maximum height of an item with the margin
                // and the padding.
                height += itemMargin + itemPadding + itemsPadding;

                // Calculate the size of the group.
                height = (itemCount * height) - itemsPadding;
                // Each item takes text lines times the font height, plus margin, padding and the
                // gap between items; the last gap is removed and the total is scaled by 1.5. For
                // example, font 13, two lines, margin 4, padding 2, gap 3 and five items give
                // (26+9)*5 - 3 = 172, then 258.
                height = (int)(height * 1.5);
            }

            // The width is the item-area width: the control width less both border distances on
            // each side. An empty group returns height 0, which BuildGroupImage treats as nothing
            // to build.
            return new Rectangle(
                0, 
                0, 
                this.Width - 2 * (defaults.PrimaryDrawingDistance + defaults.SecondaryDrawingDistance), 
                height);      
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Checks whether the scroll buttons are shown and the
        /// visual styles are active.
        /// </summary>
        internal bool IsVisualStyleActive()
        {
            // True only when useThemes is set and ThemeRenderer reports an active theme; every
            // themed-versus-classic branch in this file goes through this check.
            return (this.useThemes && 
                ThemeRenderer.IsThemeActive());
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// All the visible groups before a group index.
        /// </summary>
        /// <param name="index">The index to get all groups before</param>
        /// <returns>A collection of groups which are returned</returns>
        internal Group[] GetVisibleGroupsBefore(int index)
        {
            // The index is clamped to 0..Count, so a negative index returns nothing and an index
            // past the end returns every visible group. The order follows the collection.
            ArrayList groupsBefore = new ArrayList();
            int actualMaxIndex = index;
            if (actualMaxIndex < 0)
                actualMaxIndex = 0;
            if (actualMaxIndex > groupCollection.Count)
                actualMaxIndex = groupCollection.Count;

            // Iterate through all groups before
            // the passed group index.
            for (int i = 0; i < actualMaxIndex; i++)
            {
                Group grp = groupCollection[i];
                if (!grp.Visible)
                    continue;
                groupsBefore.Add(grp);
            }

            Group[] groups = new Group[groupsBefore.Count];
            groupsBefore.CopyTo(groups);

            return groups;
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// All the visible groups after a group index.
        /// </summary>
        /// <param name="index">The index to get all groups after</param>
        /// <returns>A collection of groups which are returned</returns>
        internal Group[] GetVisibleGroupsAfter(int index)
        {
            ArrayList groupsAfter = new ArrayList();

            // Clamped as in GetVisibleGroupsBefore, but the scan starts one past the clamped
            // index. A negative index therefore skips group 0, and an index at or past the last
            // group returns an empty array.
            int actualMaxIndex = index;

            if (actualMaxIndex < 0)
                actualMaxIndex = 0;

            if (actualMaxIndex > groupCollection.Count)
                actualMaxIndex = groupCollection.Count;

            // The groups, after the specified index, will
            // be added to the 'group after' structure.
            for (int i = actualMaxIndex + 1; i < groupCollection.Count; i++)
            {
                Group grp = groupCollection[i];
                if (!grp.Visible)
                    continue;
                groupsAfter.Add(grp);
            }

            Group[] groups = new Group[groupsAfter.Count];
            groupsAfter.CopyTo(groups);

            return groups;
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Renders the whole control to the back buffer, based upon the
        /// current group, and draws it on the passed graphics object.
        /// </summary>
        /// <param name="graphicsObject">The gfx object to draw on</param>
        internal void RenderButtonBar(Graphics graphicsObject)
        {
            // Renders everything onto backBuffer and draws the buffer onto the given Graphics
            // once, at the end; nothing reaches the target before that.
            Group grp = SelectedGroup;
            bool forceUpdate = false;

            // Nothing is drawn while needsRepaint is set.
            if (needsRepaint)
                return;

            // Without groups, an empty canvas is displayed.
            if (groupCollection.Count == 0)
            {
                GraphicsHelper.FillGradient(
                    graphicsObject, 
                    new Rectangle(0, 0, Width, Height), 
                    backFillStyle, 
                    backColor, 
                    backColorTo);

                return;
            }

            // If there are groups but none is selected, nothing is drawn and the back buffer stays
            // as it was.
            if (grp == null)
                return;

            // Let's reset the arrow bounds...
            upArrowBounds = Rectangle.Empty;
            downArrowBounds = Rectangle.Empty;

            // Should we force an update?
            if (backBuffer == null)
                forceUpdate = true;
            else if(backBuffer.Size != this.Size)
                forceUpdate = true;

            // The buffer is recreated on the first render and whenever the control size changes.
            // forceUpdate then also clears the buffer to backColor and makes every header repaint
            // regardless of its recorded state, since the new bitmap holds nothing.
            if(forceUpdate)
            {
                if(backBuffer != null)
                    backBuffer.Dispose();
                backBuffer = null;

                // This Bitmap constructor takes its resolution from the target Graphics.
                backBuffer = new Bitmap(this.Width, this.Height, graphicsObject);
            }

            // Get a new graphics object from the background image
            // we have got.
            Graphics g = Graphics.FromImage(backBuffer);

            // groupHeight is recomputed on every render before any bounds are measured, because
            // GetGroupBounds and PaintGroup depend on it. For example, padding 4, font height 13
            // and spacing 4 give 21, and a theme padding of 2 adds 4 for 25.
            this.groupHeight = defaults.DrawingPadding + (int)GroupFont.GetHeight() + defaults.DrawingSpacing;

            if (this.IsVisualStyleActive())
                this.groupHeight += 2 * ThemeRenderer.GetPushButtonPadding(g, this.Handle);

            GetScrollAreaBounds(false);
            Rectangle rect = GetScrollAreaBounds(true);
            Brush fillBrush = null;

            // The background need to be cleared.
            if(forceUpdate)
                using (SolidBrush backBrush = new SolidBrush(this.backColor)) g.FillRectangle(backBrush, 0, 0, backBuffer.Width, backBuffer.Height);

            // A background image of the group is used first, then a custom
            // group color, otherwise the control's own background.
            if (grp.BackgroundImage != null)
            {
                fillBrush = new TextureBrush(grp.BackgroundImage, WrapMode.Tile);
                g.FillRectangle(fillBrush, rect);
                fillBrush.Dispose();
            }
            else if (grp.backColor != Color.Empty && grp.backColor != Color.Transparent)
                GraphicsHelper.FillGradient(g, rect, grp.backFillStyle, grp.backColor, grp.backColorTo);
            else
                GraphicsHelper.FillGradient(g, rect, backFillStyle, backColor, backColorTo);

            /*
             * Draw the groups before the selected one
             */
            int top = defaults.PrimaryDrawingDistance;
            // Headers above the selection stack down from the top border, each advancing by
            // groupHeight plus DrawingInset. For example, border 2, height 24 and inset 1 place
            // them at 2, 27 and 52. Their hosted controls are hidden.
            Group[] groupsBefore = GetVisibleGroupsBefore(selectedGroupIndex);

            foreach (Group groupToBlit in groupsBefore)
            {
                if (groupToBlit != null)
                {
                    if (groupToBlit.childControl != null)
                        groupToBlit.childControl.Visible = false;

                    PaintGroup(g, groupToBlit, top, ItemState.Normal, forceUpdate);
                    top += groupHeight + defaults.DrawingInset;
                }
            }

            /*
             * Draw the selected group
             */
            if (showSingleGroupHeader || groupCollection.Count > 1)
            {
                // The selected header is skipped only for a single group with
                // showSingleGroupHeader off, and top is then not advanced.
                PaintGroup(g, grp, top, ItemState.Normal, forceUpdate);

                // The hosted control is positioned over the full area below the header and made
                // visible.
                if (grp.childControl != null)
                {
                    Rectangle itemBounds = GetScrollAreaBounds(true);
                    grp.childControl.Location = new Point(itemBounds.X, itemBounds.Y);
                    grp.childControl.Size = new Size(itemBounds.Width, itemBounds.Height);
                    grp.childControl.Visible = true;
                }

                // The area height is added so the following headers land below it.
                top += groupHeight + rect.Height;
            }

            Group[] groupsAfter = GetVisibleGroupsAfter(selectedGroupIndex);

            /*
             * Draw the groups after the selected one
             */
            foreach (Group groupToBlit in groupsAfter)
            {
                if (groupToBlit != null)
                {
                    if (groupToBlit.childControl != null)
                        groupToBlit.childControl.Visible = false;

                    PaintGroup(g, groupToBlit, top, ItemState.Normal, forceUpdate);
                    top += (groupHeight + defaults.DrawingInset);
                }
            }

            // The items image is built lazily and stays cached between renders. RenderGroup runs
            // only if building produced an image, which an empty group or a failed build does not.
            if (grp.groupImage == null)
                BuildGroupImage(grp, true);

            if (grp.groupImage != null)
                RenderGroup(grp);

            // An empty group still shows both scroll arrows when they are configured to stay
            // visible; their bounds are cleared first.
            if (grp.items.Count == 0 && defaults.GetScrollArrowAlwaysVisible())
            {
                upArrowBounds = Rectangle.Empty;
                downArrowBounds = Rectangle.Empty;
                DrawScrollArrow(g, false, false, false);
                DrawScrollArrow(g, true, false, false);
            }

            // The frame is drawn last so no header or fill covers it.
            DrawFrame(g);
            graphicsObject.DrawImage(backBuffer, 0, 0);
            // Cleanup.
            g.Dispose();
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Draws the header of a group in the specified state on a
        /// graphics object.
        /// </summary>
        /// <param name="graphicsObj">The graphics object to draw on.</param>
        /// <param name="group">The group</param>
        /// <param name="y">The y destination point</param>
        /// <param name="renderStyle">The state of the group header</param>
        /// <param name="doForceUpdate">Draw even if the state has not changed</param>
        internal void PaintGroup(Graphics graphicsObj, Group group, int y, ItemState renderStyle, bool doForceUpdate)
        {
            // group.state records the last drawn state. Forcing is required after the buffer was
            // recreated or cleared.
            if (group.state == renderStyle && !doForceUpdate)
                return; // no need for redundant updating..

            // The header rectangle spans the width inside the border and is groupHeight tall at
            // the given y.
            int borderDistance = defaults.PrimaryDrawingDistance;
            Rectangle itemBounds = new Rectangle(
                borderDistance, 
                y, 
                this.Width - 2 * borderDistance, 
                groupHeight);
            
            Group[] groupsAfter = GetVisibleGroupsAfter(selectedGroupIndex);
            // An empty result is replaced by a one-element array holding null, so the [0] lookup
            // below stays in range and matches no group.
            if (groupsAfter.Length == 0)
                groupsAfter = new Group[1];

            // Leave room for the scroll arrow beside the header.
            if (!defaults.GetScrollArrowOnItemArea())
            {
                // Headers that carry scroll arrows, and the first visible header after the
                // selected group, lose groupHeight + 2 pixels of width; for example 196 becomes
                // 170. In right-to-left layout the rectangle also shifts right by that amount, so
                // the freed space is on the left.
                if (group.hasScrollArrows || group == groupsAfter[0])
                {
                    itemBounds.Width -= (groupHeight + 2);

                    // if the control is RTL enabled we should move the
                    // item bounds rect to the otherside.
                    if (RightToLeft == RightToLeft.Yes)
                        itemBounds.X += (groupHeight + 2);
                }
            }

            // decrease the available space with the border at the left, right,
            // top and the bottom.
            int blackBorderSize = 1;
            bool xpEnabled = this.IsVisualStyleActive();
            ThemeRenderer.ButtonPart mode = ThemeRenderer.ButtonPart.Normal;

            if (xpEnabled)
            {
                // add the visual styles padding
                blackBorderSize += ThemeRenderer.GetPushButtonPadding(graphicsObj, this.Handle);
            }
            
            // Text and the inner border use the header inset on each side by one pixel plus any
            // theme button padding. For example, (2, 27, 196, 24) with no theme gives (3, 28, 194,
            // 22).
            Rectangle availableSpace = new Rectangle(
                itemBounds.X + blackBorderSize,
                itemBounds.Y + blackBorderSize,
                itemBounds.Width - (blackBorderSize * 2),
                itemBounds.Height - (blackBorderSize * 2));

            StringFormat strAlign = new StringFormat(StringFormatFlags.NoWrap);

            Color borderColorTop = highlightColor;
            Color borderColorBottom = shadowColor;
            Color innerBorderColorTop = Color.Empty;
            Color innerBorderColorBottom = Color.Empty;
            Color fillColor1 = Color.Empty;
            Color fillColor2 = Color.Empty;
            FillStyle fillStyle = FillStyle.Solid;

            // The header bounds are stored here. SlideToGroup and RedrawGroup later use them to find
            // the header's position.
            group.cachedBounds = itemBounds;
            SolidBrush textColorBrush;

            // Flashing overrides the hover and pressed colours, although in themed mode the button
            // part still follows renderStyle.
            if(group.flashOn)
            {
                fillColor1 = groupFlashBackColor;
                fillColor2 = groupFlashBackColorTo;
                fillStyle = groupFlashBackFillStyle;

                textColorBrush = new SolidBrush(groupFlashForeColor);
            }
            else
            {
                switch (renderStyle)
                {
                    case ItemState.Hot:
                        mode = ThemeRenderer.ButtonPart.Hot;
                        fillColor1 = groupHoverBackColor;
                        fillColor2 = groupHoverBackColorTo;
                        fillStyle = groupHoverBackFillStyle;
                        textColorBrush = new SolidBrush(groupHoverForeColor);
                        break;
                    case ItemState.Pressed:
                        mode = ThemeRenderer.ButtonPart.Pressed;
                        fillColor1 = groupDownBackColor;
                        fillColor2 = groupDownBackColorTo;
                        fillStyle = groupDownBackFillStyle;
                        textColorBrush = new SolidBrush(groupDownForeColor);
                        break;
                    default:
                        fillColor1 = groupBackColor;
                        fillColor2 = groupBackColorTo;
                        fillStyle = groupBackFillStyle;
                        textColorBrush = new SolidBrush(groupForeColor);
                        break;
                }
            }

            // In themed mode the theme draws the button, custom fill colours are used only for
            // flashing (inside the inset area), and a disabled group overrides the state part. In
            // classic mode the gradient, outer border and optional inner border come from the
            // colours chosen above and from defaults.GetColorScheme.
            if(xpEnabled)
            {
                if(!group.enabled)
                    mode = ThemeRenderer.ButtonPart.Disabled;

                ThemeRenderer.DrawButtonPart(graphicsObj, this.Handle, mode, itemBounds);

                if(group.flashOn)
                    GraphicsHelper.FillGradient(graphicsObj, availableSpace, fillStyle, fillColor1, fillColor2);
            }
            else
            {
                GraphicsHelper.FillGradient(graphicsObj, itemBounds, fillStyle, fillColor1, fillColor2);

                defaults.GetColorScheme(this, renderStyle, out borderColorTop, out borderColorBottom, out innerBorderColorTop, out innerBorderColorBottom);
                GraphicsHelper.DrawTwoToneBorder(graphicsObj, itemBounds, borderColorTop, borderColorBottom);

                // The inner border is drawn only when both inner colours are set.
                if(innerBorderColorTop != Color.Empty && innerBorderColorBottom != Color.Empty)
                    GraphicsHelper.DrawTwoToneBorder(graphicsObj, availableSpace, innerBorderColorTop, innerBorderColorBottom);
            }

            strAlign.Trimming = groupTrimming;
            strAlign.LineAlignment = groupLineAlignment;
            // Alignment is mirrored for right-to-left layout. DrawString also receives the group's
            // Enabled flag together with the highlight and shadow colours.
            strAlign.Alignment = TextUtilities.MirrorStringAlignment(groupAlignment, RightToLeft);

            TextUtilities.DrawString(graphicsObj,
                group.Text,
                GroupFont, 
                textColorBrush.Color, 
                availableSpace,
                strAlign,
                group.Enabled,
                highlightColor,
                shadowColor,
                renderingHint);
            textColorBrush.Dispose();
            strAlign.Dispose();

            // Recording the state here lets the next call with the same state return at once.
            group.state = renderStyle;
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Redraws the header of a group on the back buffer.
        /// </summary>
        /// <param name="group">The group to draw</param>
        /// <param name="enableRefresh">Also copy the back buffer to the screen</param>
        internal void RedrawGroup(Group group, bool enableRefresh)
        {
            // Repaints a header at its stored position, forced to Normal, which removes any hover
            // or pressed look. With enableRefresh the frame is redrawn, the whole buffer is copied
            // to the screen and the cursor is reset.
            if (backBuffer == null)
                return;

            Graphics g = Graphics.FromImage(backBuffer);

            // make sure it ALWAYS updates everything...
            this.PaintGroup(g, group, group.cachedBounds.Y, ItemState.Normal, true);

            if (enableRefresh)
            {
                this.DrawFrame(g);

                Graphics screen = this.CreateGraphics();
                screen.DrawImage(backBuffer, 0, 0);
                screen.Dispose();

                this.Cursor = Cursors.Default;
            }

            g.Dispose();
        }

        /// <summary>
        /// A hoverGroupIndex of -1 means no header is hovered. It is reset after the redraw, so a
        /// second call does nothing.
        /// </summary>
        internal void ClearGroupHover(bool enableRefresh)
        {
            if (backBuffer == null || hoverGroupIndex == -1)
                return;

            RedrawGroup(groupCollection[hoverGroupIndex], enableRefresh);
            hoverGroupIndex = -1;
        }

        internal void DrawFrame(Graphics g)
        {
            // The frame is drawn only when there is a border, with its colours in the opposite
            // order to the header's default border. It reads backBuffer's size, so the buffer must
            // exist.
            if (defaults.PrimaryDrawingDistance > 0)
                GraphicsHelper.DrawTwoToneBorder(g, new Rectangle(new Point(0, 0), backBuffer.Size), shadowColor, highlightColor);
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Builds the image holding all items of a group.
        /// </summary>
        /// <param name="group">The group</param>
        /// <param name="forceUpdate">Draw the items even if their state has not changed</param>
        internal void BuildGroupImage(Group group, bool forceUpdate)
        {
            // Any exception leaves groupImage null, so RenderButtonBar skips rendering the items
            // and a later render tries the build again.
            try
            {
                // An existing image is reused; a rebuild happens only after groupImage has been
                // set to null.
                if (group.groupImage != null)
                    return;

                Rectangle bounds = MeasureGroup(group);
                if (bounds.Height == 0)
                    return;

                // The last item's bounds come from its previous layout, so the bitmap height is
                // the larger of that bottom and the estimate. The group has items here because
                // MeasureGroup returned a nonzero height.
                Item lastItem = group.items[group.items.Count - 1];
                int bottom = lastItem.bounds.Y + lastItem.bounds.Height;
                // Items stack down from DrawingGap, each advanced by DrawingIndent plus its own
                // height; PaintItem passes y on to defaults.GetItemLayout.
                int y = defaults.DrawingGap;
                int spacing = defaults.DrawingIndent;

                Bitmap image = new Bitmap(bounds.Width, Math.Max(bottom, bounds.Height));

                if (group.items.Count > 0)
                {
                    RenderGroupBackground(group);

                    foreach (Item item in group.items)
                    {
                        if (item != null)
                        {
                            ItemState state = ItemState.Normal;
                            // Items under the mouse are drawn Hot, so a rebuild keeps the hover
                            // look.
                            if (item.mouseOver)
                                state = ItemState.Hot;

                            PaintItem(item, y, bounds.Width, state, forceUpdate, ref image, false);
                            y += spacing + item.bounds.Height;
                        }
                    }

                    bottom = lastItem.bounds.Y + lastItem.bounds.Height;

                    // The last item's bounds are read again after painting. A mismatch with the
                    // bitmap height is resolved either way: a short image triggers a second build,
                    // whose Math.Max now uses the new bottom, and a tall one is trimmed. For
                    // example, an estimate of 258 with items ending at 190 leaves a 190-row image.
                    if (image.Height != bottom)
                    {
                        // The image is too small for the laid out items, build it again.
                        if (image.Height < bottom)
                        {
                            image.Dispose();
                            BuildGroupImage(group, true);
                            return;
                        }

                        // Cut the image down to the height of the items.
                        Bitmap trimmedImage = new Bitmap(image.Width, bottom);
                        // The top rows are copied pixel for pixel into the shorter bitmap, and the
                        // larger one is disposed.
                        Graphics g = Graphics.FromImage(trimmedImage);
                        Rectangle rect = new Rectangle(0, 0, trimmedImage.Width, trimmedImage.Height);

                        g.DrawImage(image, rect, rect, GraphicsUnit.Pixel);
                        g.Dispose();
                        image.Dispose();

                        group.groupImage = trimmedImage;
                        return;
                    }
                }

                // Reached when the image height already equals the items' bottom.
                group.groupImage = image;
            }
            catch (Exception)
            {
                group.groupImage = null;
            }
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Draws a specific item on the items image of its group, in the
        /// specified state.
        /// </summary>
        /// <param name="item">The item to display</param>
        /// <param name="y">The Y axis of the item</param>
        /// <param name="x">The available width</param>
        /// <param name="renderStyle">The state of the item</param>
        /// <param name="forceUpdate">Update even if the state has not changed</param>
        /// <param name="targetImage">The image to draw on</param>
        /// <param name="drawTemplate">Clear the item area before drawing</param>
        internal void PaintItem(Item item, int y, int x, ItemState renderStyle, bool forceUpdate, ref Bitmap targetImage, bool drawTemplate)
        {
            // no need for redundant updating..
            if(item.state == renderStyle && !forceUpdate)
                return;

            // Draws one item into targetImage at y with width x. targetImage is passed by ref
            // because clearing the item's template replaces the bitmap. Callers such as
            // ResetItemMouseOver pass the group's groupImage field, so the field follows the
            // replacement.
            Rectangle rect, imageBounds;
            StringFormat strAlign;

            Color borderColorTop = Color.Transparent;
            Color borderColorBottom = Color.Transparent;
            Color fillColor1, fillColor2;
            FillStyle fillStyle;
            Color textColor;

            // All drawing goes into targetImage; nothing reaches the screen from this method.
            Graphics g = Graphics.FromImage(targetImage);

            // The checked look applies only in Normal state while item selection is kept, and the
            // raised hover look only in Hot state with itemsRaiseWithHover.
            bool checkedItem = renderStyle == ItemState.Normal && item.selected && keepItemSelection;
            bool hoverImage = renderStyle == ItemState.Hot && itemsRaiseWithHover;
            Point checkedOffset = defaults.GetItemCheckedOffset();
            bool actualTransparency = false;
            bool xpEnabled = IsVisualStyleActive();
            ThemeRenderer.ToolBarPart mode = ThemeRenderer.ToolBarPart.Normal;

            // get the item bounds, image bounds and text format
            defaults.GetItemLayout(g, y, x, ref item, out rect, out imageBounds, out strAlign);

            switch (renderStyle)
            {
                case ItemState.Hot:
                    mode = ThemeRenderer.ToolBarPart.Hot;
                    borderColorTop = itemHighlightColor;
                    borderColorBottom = itemShadowColor;
                    fillColor1 = itemHoverBackColor;
                    fillColor2 = itemHoverBackColorTo;
                    fillStyle = itemHoverBackFillStyle;

                    // A state-specific text colour overrides the item's own ForeColor only when it
                    // differs from the general itemForeColor; the pressed and checked cases follow
                    // the same rule.
                    if(itemHoverForeColor == itemForeColor)
                        textColor = item.ForeColor;
                    else
                        textColor = itemHoverForeColor;
                    break;
                case ItemState.Pressed:
                    mode = ThemeRenderer.ToolBarPart.Pressed;
                    borderColorTop = itemShadowColor;
                    borderColorBottom = itemHighlightColor;
                    fillColor1 = itemDownBackColor;
                    fillColor2 = itemDownBackColorTo;
                    fillStyle = itemDownBackFillStyle;

                    if(itemDownForeColor == itemForeColor)
                        textColor = item.ForeColor;
                    else
                        textColor = itemDownForeColor;
                    break;
                default:
                    if(checkedItem)
                    {
                        mode = ThemeRenderer.ToolBarPart.Checked;
                        fillColor1 = itemDownBackColor;
                        fillColor2 = itemDownBackColorTo;
                        fillStyle = itemDownBackFillStyle;
                        borderColorTop = itemShadowColor;
                        borderColorBottom = itemHighlightColor;

                        if(itemDownForeColor == itemForeColor)
                            textColor = item.ForeColor;
                        else
                            textColor = itemDownForeColor;
                    }
                    else
                    {
                        mode = ThemeRenderer.ToolBarPart.Normal;
                        fillColor1 = itemBackColor;
                        fillColor2 = itemBackColorTo;
                        fillStyle = itemBackFillStyle;
                        textColor = item.ForeColor;
                    }
                    break;
            }

            // An item counts as transparent when themed, or when the rendering hint is not
            // SingleBitPerPixel and either fill colour is Transparent. Such items are not cleared;
            // the group background is drawn under them instead.
            actualTransparency = xpEnabled || (renderingHint != TextRenderingHint.SingleBitPerPixel && (fillColor1 == Color.Transparent || fillColor2 == Color.Transparent));

            // Clear the area of the item, keeping the rest of the image.
            if(drawTemplate && !actualTransparency)
            {
                // A new bitmap starts fully transparent, and only the rows above and below
                // item.bounds are copied in, so the item's rows stay empty. For example, a 400-row
                // image with the item spanning 100 to 140 copies rows 0–99 and 140–399. The
                // Graphics is recreated on the new bitmap because the old one is disposed.
                Bitmap clearedImage = new Bitmap(targetImage.Width, targetImage.Height);
                Graphics copyGraphics = Graphics.FromImage(clearedImage);
                
                Rectangle rectAbove = new Rectangle(0, 0, targetImage.Width, item.bounds.Top);
                Rectangle rectBelow = new Rectangle(0, item.bounds.Bottom, targetImage.Width, targetImage.Height - item.bounds.Bottom);

                copyGraphics.DrawImage(targetImage, rectAbove, rectAbove, GraphicsUnit.Pixel); 
                copyGraphics.DrawImage(targetImage, rectBelow, rectBelow, GraphicsUnit.Pixel);
                    
                copyGraphics.FillRectangle(new SolidBrush(Color.Transparent), item.bounds);
                copyGraphics.Dispose();

                targetImage.Dispose();
                targetImage = clearedImage;

                g.Dispose();
                g = Graphics.FromImage(targetImage);
            }

            // draw the group background behind a transparent item.
            if(actualTransparency && item.Parent.cachedBitmap != null)
            {
                // The parent's background bitmap is sampled at the item's position, moved by
                // SecondaryDrawingDistance and up by scrollBias. For example, an item at (0, 120)
                // with inset 3 and scrollBias 86 reads from (3, 37).
                Rectangle sourceRect = item.bounds;
                sourceRect.X = sourceRect.X + defaults.SecondaryDrawingDistance;
                sourceRect.Y = sourceRect.Y - scrollBias + defaults.SecondaryDrawingDistance;

                g.DrawImage(item.Parent.cachedBitmap, 
                    item.bounds, 
                    sourceRect, 
                    GraphicsUnit.Pixel);
            }

            if(!xpEnabled)
            {
                GraphicsHelper.FillGradient(g, rect, fillStyle, fillColor1, fillColor2);

                // In classic mode, a checked item gets a 50 percent hatch of highlightColor over
                // its fill when ItemsCheckWhenDown is set.
                if(checkedItem && defaults.ItemsCheckWhenDown)
                {
                    HatchBrush brush = new HatchBrush(HatchStyle.Percent50, highlightColor, Color.Transparent);
                    g.FillRectangle(brush, rect);
                    brush.Dispose();
                    brush = null;
                }
            }

            // move the image (and maybe the text) of a checked or pressed item.
            if(checkedItem || (keepItemSelection && item.selected && (renderStyle == ItemState.Hot || renderStyle == ItemState.Pressed)) || (itemsMoveWithClick && renderStyle == ItemState.Pressed))
            {
                // The offset applies to checked items, to selected items that are hot or pressed
                // while selection is kept, and to any pressed item when itemsMoveWithClick is set.
                // Text moves too when ItemTextMoves is set, which changes item.textBounds itself.
                imageBounds.Offset(checkedOffset);

                if(defaults.ItemTextMoves)
                    item.textBounds.Offset(checkedOffset);
            }

            // draw a faded copy of the image and lift the image above it.
            if(hoverImage)
            {
                // The hover raise draws a faded copy at the normal spot, then moves the real image
                // 2 pixels up and left, on top of any checked offset.
                GraphicsHelper.DrawFadedImage(g, item.Image, imageBounds.X, imageBounds.Y);

                Point shadowOffset = new Point(-2, -2);
                imageBounds.Offset(shadowOffset);

                if(defaults.ItemTextMoves)
                    item.textBounds.Offset(shadowOffset);
            }

            if(xpEnabled)
            {
                // Disabled is applied first and HotChecked second, so a selected hot item uses
                // HotChecked even when disabled.
                if(!item.enabled)
                    mode = ThemeRenderer.ToolBarPart.Disabled;

                if(item.selected && renderStyle == ItemState.Hot && keepItemSelection)
                    mode = ThemeRenderer.ToolBarPart.HotChecked;
                
                ThemeRenderer.DrawToolBarPart(g, this.Handle, mode, rect);
            }
            else
                GraphicsHelper.DrawTwoToneBorder(g, rect, borderColorTop, borderColorBottom);

#region Text & Image drawing
            Image itemImage = item.Image;
            if(itemImage != null)
            {
                if(item.Enabled == true)
                    g.DrawImage(itemImage, imageBounds);
                else
                {
                    // Disabled images are drawn in the disabled style by ControlPaint into a
                    // bitmap of the image's own size, then scaled into imageBounds like enabled
                    // ones.
                    Bitmap disabledImage = new Bitmap(itemImage.Width, itemImage.Height);
                    Graphics disabledGraphics = Graphics.FromImage(disabledImage);

                    ControlPaint.DrawImageDisabled(disabledGraphics, itemImage, 0, 0, Color.Transparent);
                    disabledGraphics.Dispose();

                    g.DrawImage(disabledImage, imageBounds);
                    disabledImage.Dispose();
                }
            }

            TextUtilities.DrawString(g, 
                    item.Text, 
                    item.Font, 
                    textColor, 
                    item.textBounds, 
                    strAlign, 
                    item.Enabled,
                    highlightColor,
                    shadowColor,
                    renderingHint);
            g.Dispose();

#endregion
            /*
             * Mark the item as drawn in this state, so it is only
             * drawn again when the state changes.
             */
            item.state = renderStyle;
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Forces the control to set the hovered item
        /// to the "unselected"-state...
        /// </summary>
        internal void ResetItemMouseOver()
        {
            // A hoverItemIndex of -1 means no item is hovered.
            if(hoverItemIndex == -1)
                return;

            try
            {
                if(selectedGroupIndex > -1 && selectedGroupIndex < groupCollection.Count)
                {
                    Group selectedGroup = groupCollection[selectedGroupIndex];
                    
                    // Without an items image only the mouseOver flags are cleared; BuildGroupImage
                    // reads them and draws every item Normal on its next build.
                    if(selectedGroup.groupImage == null)
                    {
                        foreach(Item item in selectedGroup.items)
                            item.mouseOver = false;
                        return;
                    }

                    if(hoverItemIndex < selectedGroup.items.Count)
                    {
                        Item itm = selectedGroup.items[hoverItemIndex];

                        itm.mouseOver = false;
                        // The item is redrawn Normal with forcing and template clearing, which can
                        // swap the group's items image through the ref parameter. Only that image
                        // changes; the screen is not updated here.
                        PaintItem(itm, itm.bounds.Y, itm.bounds.Width, ItemState.Normal, true, ref selectedGroup.groupImage, true);
                    }
                }
            }
            catch(Exception mException)
            {
                // Errors are written to the console and swallowed, and the finally still resets
                // hoverItemIndex.
                Console.WriteLine("InternalResetItemMouseOver error: " + mException.ToString());
            }
            finally
            {
                hoverItemIndex = -1;
            }
        }

        /// ---------------------------------------------------------------
        /// <summary>
        /// Draws the frame on the back buffer and copies the back
        /// buffer to the screen.
        /// </summary>
        internal void RefreshDisplay()
        {
            // Does nothing before the first render creates the back buffer. Otherwise it repeats
            // the refresh step of RedrawGroup: draw the frame, copy the whole buffer to the
            // screen, reset the cursor.
            if(backBuffer == null)
                return;
            Graphics g = Graphics.FromImage(backBuffer);

            DrawFrame(g);

            Graphics screen = this.CreateGraphics();
            screen.DrawImage(backBuffer, 0, 0);
            screen.Dispose();

            g.Dispose();
            this.Cursor = Cursors.Default;
        }
    } //ButtonBar
}
