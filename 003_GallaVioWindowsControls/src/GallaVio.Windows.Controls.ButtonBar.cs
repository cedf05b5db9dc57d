using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;

namespace GallaVio.Windows.Controls
{
	/// <summary>
	/// A control used to display a list of buttons with various style options, with support for
	/// multiple groups of buttons, scrolling and more.
	/// </summary>
	public sealed partial class ButtonBar : Control
	{
		#region ControlUnique

        /// <summary>
        /// Arguments for Mouse events.
        /// </summary>
        [Description("Arguments for Group mouse events.")]
        public partial class GroupMouseEventArgs : MouseEventArgs
        {
            public Group Group { get; private set; }

            public GroupMouseEventArgs(Group group, MouseEventArgs e)
                : base(e.Button, e.Clicks, e.X, e.Y, e.Delta)
            {
				Group = group;
			}
        }

        /// <summary>
        /// Arguments for Drag events.
        /// </summary>
        [Description("Arguments for Group drag events.")]
        public partial class GroupDragEventArgs : DragEventArgs
        {
            public Group Group { get; private set; }

			public GroupDragEventArgs(Group group, DragEventArgs e)
                : base(e.Data, e.KeyState, e.X, e.Y, e.AllowedEffect, e.Effect)
            {
				Group = group;
			}
        }

        /// <summary>
        /// Arguments for Drag Start event.
        /// </summary>
        public partial class GroupDragStartEventArgs : GroupEventArgs
		{
			public MouseButtons Button { get; private set; }

			public GroupDragStartEventArgs(Group group, MouseButtons button) : base(group)
			{
				Button = button;
            }
        }

        /// <summary>
        /// Arguments for Renamed Event.
        /// </summary>
        [Description("Arguments for Group renamed event.")]
        public partial class GroupRenamedEventArgs : GroupEventArgs
        {
            public string NewText { get; private set; }

            /// <summary>
            /// Set by a handler to keep the old text.
            /// </summary>
            public bool CancelEdit { get; set; }

            public GroupRenamedEventArgs(Group group, string newText) : base(group)
            {
                NewText = newText;
			}
        }

        /// <summary>
        /// Arguments for Scroll Event.
        /// </summary>
        [Description("Arguments for Group scroll events.")]
        public partial class GroupScrollEventArgs : GroupEventArgs
        {
            public bool ScrolledUp { get; private set; }

            public GroupScrollEventArgs(Group group, bool scrolledUp) : base(group)
            {
                ScrolledUp = scrolledUp;
            }
        }

        /// <summary>
        /// Arguments for Mouse events.
        /// </summary>
        [Description("Arguments for Item mouse events.")]
        public partial class ItemMouseEventArgs : MouseEventArgs
        {
            public Item Item { get; private set; }

            public ItemMouseEventArgs(Item item, MouseEventArgs e)
                : base(e.Button, e.Clicks, e.X, e.Y, e.Delta)
            {
				Item = item;
			}
        }

        /// <summary>
        /// Arguments for Drag events.
        /// </summary>
        [Description("Arguments for Item drag events.")]
        public partial class ItemDragEventArgs : DragEventArgs
        {
            public Item Item { get; private set; }

			public ItemDragEventArgs(Item item, DragEventArgs e)
                : base(e.Data, e.KeyState, e.X, e.Y, e.AllowedEffect, e.Effect)
            {
				Item = item;
			}
        }

        public partial class ItemDragStartEventArgs : ItemEventArgs
		{
			public MouseButtons Button { get; private set; }

			public ItemDragStartEventArgs(Item item, MouseButtons button) : base(item)
			{
				Button = button;
            }
        }

        /// <summary>
        /// Arguments for Renamed Event.
        /// </summary>
        [Description("Arguments for Item renamed event.")]
        public partial class ItemRenamedEventArgs : ItemEventArgs
        {
            public string NewText { get; private set; }

            /// <summary>
            /// Set by a handler to keep the old text.
            /// </summary>
            public bool CancelEdit { get; set; }

            public ItemRenamedEventArgs(Item item, string newText) : base(item)
            {
                NewText = newText;
			}
        }

		/// <summary>
		/// A Group is an object that contains a list of items.
		/// </summary>
		[Description("Group is an object that allows grouping of items within the control."),
        ToolboxItem(false),
		DefaultProperty("Text"),
        DesignTimeVisible(false),
        TypeConverter(typeof(GroupConverter))]
		public sealed class Group : ICloneable, IDisposable
		{
			#region Constructors

			#region Group()

			public Group()
			{
				reserved = null;
				backColor = Color.Transparent;
				backColorTo = Color.Transparent;
				backFillStyle = FillStyle.Solid;
				backgroundImage = null;
				childControl = null;
				cachedBitmap = null;
				cachedBounds = Rectangle.Empty;
				dragTimerTick = 0;
				enabled = true;
				flashOn = false;
				flashTimer = null;
				groupImage = null;
				items = null;
				selectedIndex = -1;
				state = ItemState.None;
				hoverOnHeader = true;
				parent = null;
				selected = false;
				tag = null;
				text = "";
				toolTipText = "";
				view = ButtonBarView.LargeIcons;
				visible = true;
				// The collection is created last and is owned by this group. Every constructor
				// chains here, so items is never null after construction.
				items = new ItemCollection(this);
			}

			#endregion

			#region Group(string)
            
            public Group(string groupText) : this()
			{
                // The tooltip starts equal to the text. The Text setter keeps them in step for as
                // long as they stay equal.
                text = groupText;
                toolTipText = groupText;
			}

			#endregion

			#region Group(string, ButtonBarView)
            
            public Group(string groupText, ButtonBarView groupView) : this(groupText)
			{
                view = groupView;
			}

			#endregion

			#region Group(string, string, ButtonBarView)
			public Group(string groupText, string groupToolTipText, ButtonBarView groupView) : this(groupText)
			{
				toolTipText = groupToolTipText;
				view = groupView;
			}
			#endregion

			#region Group(string, int, ButtonBar.Item[])

			public Group(string groupText, int groupSelectedItem, Item[] groupItems) : this(groupText)
			{
				if(groupItems != null)
				{
					items.AddRange(groupItems);

					if(items.Count > 0)
					{
						int i = 0;

						// An out-of-range requested index falls back to the first item. For
						// example, 5 with three items selects index 0. An empty array leaves
						// nothing selected.
						if(groupSelectedItem < 0 || groupSelectedItem >= items.Count)
						{
							i = 0;
						}
						else
						{
							i = groupSelectedItem;
						}

						SelectedItem = items[i];
					}
					else
					{
						selectedIndex = -1;
					}
				}
			}

			#endregion

			#region Group(string, ButtonBarView, int, ButtonBar.Item[])

			public Group(string groupText, ButtonBarView groupView, int groupSelectedItem, Item[] groupItems) : this(groupText, groupSelectedItem, groupItems)
			{
				view = groupView;
			}

			#endregion

			#region Group(string, string, ButtonBarView, int, ButtonBar.Item[])
			public Group(string groupText, string groupToolTipText, ButtonBarView groupView, int groupSelectedItem, Item[] groupItems) : this(groupText, groupView, groupSelectedItem, groupItems)
			{
				toolTipText = groupToolTipText;
			}
			#endregion

			#region Group(string, ButtonBarView, Image, bool, object, bool, int, params

			public Group(string groupText, ButtonBarView groupView, Image groupBackgroundImage, bool groupEnabled, object groupTag, bool groupVisible, int groupSelectedItem, Item[] groupItems) : this(groupText, groupView, groupSelectedItem, groupItems)
			{
				backgroundImage = groupBackgroundImage;
				enabled = groupEnabled;
				tag = groupTag;
				visible = groupVisible;
			}

			#endregion

			#region Group(string, string, ButtonBarView, Color, Image, bool, object, bool, int, params ButtonBar.Item)
            
			public Group(string groupText, string groupToolTipText, ButtonBarView groupView, Color groupBackColor, Image groupBackgroundImage, bool groupEnabled, object groupTag, bool groupVisible, int groupSelectedItem, ButtonBar.Item[] groupItems) : this(groupText, groupView, groupBackgroundImage, groupEnabled, groupTag, groupVisible, groupSelectedItem, groupItems)
			{
				backColor = groupBackColor;
				toolTipText = groupToolTipText;
			}

			#endregion

			public Group(string groupText, string groupToolTipText, ButtonBarView groupView, Color groupBackColor, Color groupBackColorTo, FillStyle groupBackFillStyle, Image groupBackgroundImage, bool groupEnabled, object groupTag, bool groupVisible, int groupSelectedItem, Control groupChildControl, ButtonBar.Item[] groupItems) : this(groupText, groupToolTipText, groupView, groupBackColor, groupBackgroundImage, groupEnabled, groupTag, groupVisible, groupSelectedItem, groupItems)
			{
				backColorTo = groupBackColorTo;
				backFillStyle = groupBackFillStyle;
				childControl = groupChildControl;
			}

			#endregion

			#region Methods

			#region IDisposable.Dispose()

			/// <summary>
            /// Releases the resources used by the Group.
            /// </summary>
            void IDisposable.Dispose()
			{
                // Disposing drops the parent link, stops flashing and disposes the background image.
                parent = null;

                if(flashTimer != null)
                    Flash();

                if(backgroundImage != null)
                {
                    backgroundImage.Dispose();
                    backgroundImage = null;
				}
			}

			#endregion
            
            #region Clone()

			/// <summary>
            /// Creates an identical copy of the Group.
            /// </summary>
            [Description("Creates an identical copy of the group.")]
            public Group Clone()
			{
                ICloneable cloneable=this;

				return (Group)cloneable.Clone();
            }

			#endregion

			#region ICloneable.Clone()

			/// <summary>
            /// Creates an identical copy of the Group.
            /// </summary>
            [Description("Creates an identical copy of the group.")]
            object ICloneable.Clone()
			{
                Item[] groupItems = new Item[items.Count];

                for(int i=0;i<items.Count;i++)
				{
                    groupItems[i] = items[i].Clone();
                }

                // Items and the background image, which each group disposes, are copied; the tag
                // is passed as the same reference. ChildControl is not passed, and the copy has no
                // parent.
                return new Group(text, toolTipText, View, backColor, backColorTo, backFillStyle, backgroundImage == null ? null : (Image)backgroundImage.Clone(), enabled, tag, visible, selectedIndex, null, groupItems);
            }

			#endregion

            #region AssignParent

            [ObfuscationAttribute(Exclude = false)]
            internal void AssignParent(ButtonBar value)
            {
				parent = value;

                Exception tooManyGroups = new Exception("Only 2 groups can be added in the trial version.");

                // This is a trial limit. The group is refused when the control's group count
                // equals the parent's visibleItemCount. Note that parent has already been assigned
                // before any of these checks can throw.
                if(value.groupCollection.Count == parent.visibleItemCount)
                {
                    throw tooManyGroups;
                }

                Exception tooManyItems = new Exception("Only 6 items can be added in the trial version, with a maximum of 4 per group.");

				if(parent != null)
				{
					int i=0;

					foreach(Group group in parent.groupCollection)
					{
						if(group != null)
						{
							i += group.items.Count;
						}
					}

					// This is a trial limit. It throws when the total number of items across all
					// groups equals twice the parent's gapSize.
					if(i == 2 * parent.gapSize)
					{
						throw tooManyItems;
					}
				}

				// The hard trial cap refuses a group once two groups are already in the
				// collection.
				if(value.groupCollection.Count == 2)
				{
					throw tooManyGroups;
				}
            }

            #endregion
            
            #region BeginEdit

            /// <summary>
			/// This places the Group text into edit mode to allow a user to change the text.
			/// </summary>
			[Description("Places the Group text into edit mode to allow a user to change the text.")]
			public void BeginEdit()
			{
				// This requires the group to be attached to a control, because parent is
				// dereferenced directly.
				parent.BeginEdit(this);
			}

			#endregion

			#region Flash

			/// <summary>
			/// This starts or stops flashing of the Group header to attract user attention.
			/// </summary>
			[Description("Starts or stops flashing of the Group header to attract user attention.")]
			public void Flash()
			{
				// flashOn is cleared first so that the redraw after stopping shows the header in
				// its normal state. Calling the method again toggles flashing off.
				flashOn = false;

				if(flashTimer != null)
				{
					flashTimer.Stop();
                    flashTimer.Tick -= new EventHandler(OnFlashTick);
                    flashTimer.Dispose();
                    flashTimer = null;

					RefreshGroup(false);
				}
				else
				{
					flashTimer = new Timer();
					// The Timer interval is in milliseconds and comes from the owning control, so
					// flashing can only start once the group has a parent.
					flashTimer.Interval = parent.groupFlashTime;
                    flashTimer.Tick += new EventHandler(OnFlashTick);
					flashTimer.Start();
				}
			}

            #endregion

            #region OnFlashTick
            
            internal void OnFlashTick(object sender, EventArgs e)
			{
				// Each tick inverts the flash state and redraws the header without rebuilding the
				// item bitmap.
				flashOn = !flashOn;
				RefreshGroup(false);
			}

			/// <summary>
			/// When bitmapInvalidate is true, the cached group image is rebuilt first. The
			/// control's cached images are cleared only for the selected group, and only when the
			/// control is not already waiting to repaint.
			/// </summary>
			internal void RefreshGroup(bool bitmapInvalidate)
			{
				if(parent != null)
				{
					if(bitmapInvalidate)
					{
						InvalidateImageCache();
					}

					if(selected && !parent.needsRepaint)
					{
						parent.ClearCachedImages(true, false);
					}
				}
			}

			#endregion

			#region InvalidateImageCache

			internal void InvalidateImageCache()
			{
				// Nothing happens while the control already needs a repaint, since that repaint
				// will rebuild the image anyway. The old bitmap is disposed before being replaced
				// so that GDI handles do not pile up.
				if(parent != null && !parent.needsRepaint)
				{
					if(groupImage != null)
					{
						groupImage.Dispose();
					}

					groupImage = null;

					parent.BuildGroupImage(this, true);
				}
			}

			#endregion

			#endregion

			#region Properties

			#region BackColor

			/// <summary>
            /// Gets/sets the background colour of the group.
            /// </summary>
            [Description("Gets or sets the background color that is shown behind the items in a group."),
            Category("Appearance"),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			public Color BackColor
			{
				get
				{
                    return backColor;
				}
				set
				{
                    if(backColor != value)
                    {
                        backColor = value;

                        RefreshGroup(true);
                    }
				}
			}

			/// <summary>
            /// Design time support
            /// </summary>
            [EditorBrowsable(EditorBrowsableState.Advanced)]
            [Description("Design time support")]
			public bool ShouldSerializeBackColor()
			{
                // This is only serialized when it is a real colour, because Transparent is the
                // constructor default.
                return (backColor != Color.Transparent && backColor != Color.Empty);
			}

			#endregion

			#region BackColorTo

			/// <summary>
            /// Gets/sets the background fade-to colour of the group.
            /// </summary>
            [Description("Gets or sets the background fade-to color that is shown behind the items in a group."),
            Category("Appearance"),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			public Color BackColorTo
			{
				get
				{
                    return backColorTo;
				}
				set
				{
                    if(backColorTo != value)
                    {
                        backColorTo = value;

                        RefreshGroup(true);
                    }
				}
			}

			/// <summary>
            /// Design time support
            /// </summary>
            [EditorBrowsable(EditorBrowsableState.Advanced)]
            [Description("Design time support")]
			public bool ShouldSerializeBackColorTo()
			{
                // BackColorTo is serialized only when it differs from BackColor, since equal
                // colours give the same result as a solid fill.
                return backColorTo != backColor;
			}

			#endregion

			#region BackFillStyle

			/// <summary>
            /// Gets/sets the background fill style for for a group.
            /// </summary>
            [Description("Gets or sets the background fill style for for a Group."),
            Category("Appearance"),
			RefreshProperties(RefreshProperties.All),
			DefaultValue(typeof(FillStyle), "Solid"),
			Editor(typeof(FillStyleEditor), typeof(UITypeEditor))]
			public FillStyle BackFillStyle
			{
				get
				{
                    return backFillStyle;
				}
				set
				{
                    if(backFillStyle != value)
                    {
                        backFillStyle = value;

                        RefreshGroup(true);
                    }
				}
			}

			#endregion

			#region BackgroundImage

			/// <summary>
            /// Gets/sets the background image for item blocks in a group.
            /// </summary>
			[Description("Gets or sets the background image that is shown behind the items in a group."),
			Category("Appearance"),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
			DefaultValue((string)null)]
			public Image BackgroundImage
			{
				get
				{
                    return backgroundImage;
				}
				set
				{
                    if(backgroundImage != value)
                    {
                        // The previous image is disposed on replacement, so the caller must not
                        // keep using an image once it has been swapped out.
                        if(backgroundImage != null)
                        {
                            backgroundImage.Dispose();
						}

                        backgroundImage = null;

                        backgroundImage = value;

                        RefreshGroup(true);
                    }
				}
			}

			#endregion

			#region ChildControl

			/// <summary>
            /// Gets/sets a control that may be associated with a group.
            /// </summary>
			[Description("Gets or sets the control to display in the group instead of items."),
			Category("Appearance"),
			DefaultValue((string)null)]
			public Control ChildControl
			{
				get
				{
                    return childControl;
				}
				set
				{
					// The control is moved onto the bar, which shows it while the group is
					// selected; the one it replaces is taken off the bar.
					if(childControl != value)
					{
						if(parent != null && childControl != null)
						{
							parent.Controls.Remove(childControl);
						}

						childControl = value;

						if(parent != null)
						{
							if(childControl != null)
							{
								parent.Controls.Add(childControl);
							}

							parent.ClearCachedImages(true, false);
						}
					}
				}
			}

			#endregion

			#region Enabled

			/// <summary>
            /// Gets/sets whether a group is enabled or disabled.
            /// </summary>
            [Description("Gets or sets a value indicating whether the group is enabled."),
            Category("Behavior"),
			DefaultValue(true),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public bool Enabled
			{
				get
				{
					return enabled;
				}
				set
				{
                    enabled = value;

                    if(parent != null)
                    {
						// When the selected group is disabled, selection moves to the nearest
						// enabled visible group before it, searching backwards. Only when no
						// groups come before does it search the groups after. If a group is found,
						// the method returns and skips the ClearCachedImages call below. If none
						// is found, the disabled group stays selected.
						if(!enabled && this.Selected)
						{
							ButtonBar.Group[] groups = parent.GetVisibleGroupsBefore(parent.selectedGroupIndex);

							if(groups.Length > 0)
							{
								Array.Reverse(groups);
								
								foreach(ButtonBar.Group group in groups)
								{
									if(group != null)
									{
										if(group.enabled)
										{
											group.Selected = true;
											return;
										}	
									}
								}
							}
							else
							{
								groups = parent.GetVisibleGroupsAfter(parent.selectedGroupIndex);

								if(groups.Length > 0)
								{
									foreach(ButtonBar.Group group in groups)
									{
										if(group != null)
										{
											if(group.enabled)
											{
												group.Selected = true;
												return;
											}	
										}
									}
								}
							}
						}

                        parent.ClearCachedImages(true, false);
                    }
				}
			}

			#endregion

			#region Items

			/// <summary>
            /// Gets the collection of items that the group contains.
            /// </summary>
            [Description("Gets the collection of items that the group contains."),
            Category("Data"),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public ItemCollection Items
			{
				get
				{
                    return items;
				}
			}

			#endregion

			#region Parent

			/// <summary>
            /// Gets the ButtonBar control that a group is assigned to.
            /// </summary>
            [Description("Gets the buttonbar control that the group is assigned to."),
            Category("Misc"),
			Browsable(false),
			DefaultValue((string)null),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public ButtonBar Parent
			{
                get
				{
                    return parent;
                }
            }

			#endregion
			
			#region Selected

			/// <summary>
            /// Gets/sets whether the group is selected or not.
            /// </summary>
            [Description("Gets or sets a value indicating whether the group is currently selected and showing it's content."),
            Category("Appearance"),
			DefaultValue(false)]
			public bool Selected
			{
				get
				{
					return selected;
				}
				set
				{
					if(selected != value)
					{
						// A disabled group throws on any change, including being deselected.
						if(!enabled)
						{
							throw new Exception("This group cannot be selected because it is not enabled.");
						}
						else
						{
							selected = value;

							if(parent != null)
							{
								if(selected)
								{
									// The control is told about the new selection before
									// EnsureGroupSelected runs. It runs for deselection as
									// well.
									parent.SelectedGroup = this;
								}

								parent.EnsureGroupSelected(this);
							}
						}
					}
				}
			}

			#endregion

			#region SelectedItem

			/// <summary>
            /// Gets/sets the currently selected item within a related group.
            /// </summary>
			[Description("Gets or sets the currently selected item within the group."),
            Category("Misc"),
			Browsable(false),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public Item SelectedItem
			{
				get
				{
					if(items.Count > 0 && selectedIndex > -1 && selectedIndex < items.Count)
					{
                        return items[selectedIndex];
                    }

                    return null;
				}
				set
				{
					// Assigning to an empty group is ignored silently.
					if(items.Count == 0)
					{
						return;
					}

					int indexOf = -1;

                    try
                    {
                        indexOf = items.IndexOf(value);
                    }
					catch(Exception exc)
					{
                        throw exc;
					}

					if(selectedIndex != indexOf)
					{
						try
						{
							selectedIndex = indexOf;

							// The target is marked through the field rather than the property,
							// which avoids re-entering Item.Selected and SyncItemSelection.
							if(!items[selectedIndex].selected)
							{
								items[selectedIndex].selected = true;
							}

							// Every other item is cleared, so at most one item ends up selected.
							foreach(Item item in items)
							{
								if(item != null)
								{
									if(item.selected && item != value)
									{
										item.selected = false;
									}
								}
							}

							// Selecting an item makes it visible as a side effect.
							if(!value.Visible)
							{
								value.Visible = true;
							}
						}
						finally
						{
							// The finally block still refreshes even if selection throws. It
							// redraws only during a drag or when the control keeps item selection.
							if(parent != null)
							{
								if(parent.itemsMoveWithClick || parent.keepItemSelection)
								{
									RefreshGroup(true);
								}
							}
						}
					}
				}
			}

			/// <summary>
			/// This keeps the rule that a non-empty group always has a selected item by selecting
			/// the first item when none is selected. It returns whether the given item is the
			/// selected one. An empty group resets the index to -1.
			/// </summary>
			internal bool SyncItemSelection(Item item)
			{
				if(items.Count == 0)
				{
					selectedIndex = -1;
					return false;
				}
				
				bool existingSelected = false;

				foreach(Item item2 in items)
				{
					if(item2 != null)
					{
						if(item2.Selected)
						{
							existingSelected = true;
							break;
						}
					}
				}

				if(!existingSelected)
				{
					// Set through the field and SelectedItem, because Item.Selected refuses a
					// disabled first item.
					items[0].selected = true;
					SelectedItem = items[0];
				}

				if(this.SelectedItem == item)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			#endregion

			#region Tag

			/// <summary>
            /// Gets/sets the group's Tag.
            /// </summary>
            [Description("Gets or sets the object that contains data about the group."),
            Category("Data"),
			DefaultValue((string)null),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			TypeConverter(typeof(System.ComponentModel.StringConverter))]
			public object Tag
			{
				get
				{
                    return tag;
				}
				set
				{
                    tag = value;
				}
			}

			#endregion

			#region Text

			/// <summary>
            /// Gets/sets the text displayed on the group.
            /// </summary>
            [Description("Gets or sets the text displayed on the group."),
            Category("Appearance"),
			RefreshProperties(RefreshProperties.All),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			Localizable(true),
			DefaultValue("")]
			public string Text
			{
				get
				{
                    return text;
				}
				set
				{
                    if(text != value)
                    {
                        // The tooltip follows the text only while the two are equal. A tooltip
                        // that has been set separately is preserved.
                        if(toolTipText == text)
						{
                            toolTipText = value;
						}

						text = value;

                        if(parent != null)
                        {
                            parent.RedrawGroup(this, true);
                        }
                    }
				}
			}

			#endregion

			#region ToolTipText

            /// <summary>
            /// Gets/sets the tool tip text for the group.
            /// </summary>
            [Description("Gets or sets the text that appears as a tool tip for the group."),
            Category("Appearance"),
			Localizable(true),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public string ToolTipText
			{
				get
				{
                    return toolTipText;
				}
				set
				{
					toolTipText = value;
				}
			}

			/// <summary>
            /// Design time support
            /// </summary>
            [EditorBrowsable(EditorBrowsableState.Advanced)]
            [Description("Design time support")]
			public bool ShouldSerializeToolTipText()
			{
                // The tooltip is serialized only when it differs from the text, because Text
                // regenerates it otherwise.
                return toolTipText != text;
			}

			#endregion

			#region View

			/// <summary>
            /// Gets/sets as to whether to display the group with large or small icons.
            /// </summary>
            [Description("Gets or sets a value specifying the view for the group."),
            Category("Appearance"),
			DefaultValue(ButtonBarView.LargeIcons),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public ButtonBarView View
			{
				get
				{
                    return view;
				}
				set
				{
                    view = value;

					if(parent != null)
					{
						// The view falls back to the other icon size when the control's defaults
						// do not support the requested one. If neither size is supported, the view
						// ends up as LargeIcons.
						if(view == ButtonBarView.LargeIcons && !parent.defaults.SupportsLargeIcons)
						{
							view = ButtonBarView.SmallIcons;
						}

						if(view == ButtonBarView.SmallIcons && !parent.defaults.SupportsSmallIcons)
						{
							view = ButtonBarView.LargeIcons;
						}

						// Scrolling restarts at the top, because item heights change with the
						// view.
						parent.firstVisibleIndex = 0;
						parent.scrollBias = 0;
					}

                    RefreshGroup(true);
                }
			}

			#endregion

			#region Visible

			/// <summary>
            /// Gets/sets whether a group is visible or not.
            /// </summary>
            [Description("Gets or sets a value indicating whether the group is visible."),
            Category("Behavior"),
			DefaultValue(true),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public bool Visible
			{
				get
				{
					return visible;
				}
				set
				{
                    // Hiding a group clears the control's cached images, but it does not change
                    // which group is selected.
                    visible = value;

                    if(parent != null)
                    {
                        parent.ClearCachedImages(true, false);
                    }
				}
			}

			#endregion
         
			#region Xml


			/// <summary>
            /// Gets/sets groups within a ButtonBar control in Xml format.
            /// </summary>
            [Description("Gets or sets the XML serialization of the group and its contents."),
			Browsable(false),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public XmlDocument Xml
			{
                get
                {
                    // Create new XmlDocument.
                    XmlDocument xd=new XmlDocument();

                    // Append Declaration and Root document elements.
                    xd.AppendChild(xd.CreateProcessingInstruction("xml", "version=\"1.0\""));
                    XmlElement root=xd.CreateElement("gallaviobuttonbar");
                    // The root carries the control version, and the setter refuses documents whose
                    // version is newer than its own.
                    root.SetAttribute("version", parent.Version.ToString());
                    xd.AppendChild(root);

                    XmlElement groupElement = xd.CreateElement("group");
                    groupElement.SetAttribute("text", text);
                    groupElement.SetAttribute("toolTip", toolTipText);
                    
                    // Transparent colours and the Solid fill are left out to keep the XML short.
                    // The setter supplies those values when the attributes are missing.
                    if(backColor != Color.Transparent)
                    {
                        groupElement.SetAttribute("backColor", backColor.ToArgb().ToString());
                    }

                    if(backColorTo != Color.Transparent)
                    {
                        groupElement.SetAttribute("backColorTo", backColorTo.ToArgb().ToString());
                    }

                    if(backFillStyle != FillStyle.Solid)
                    {
                        groupElement.SetAttribute("backFillStyle", backFillStyle.ToString());
                    }

					if(backgroundImage != null)
                    {
                        XmlElement backgroundImageElement = xd.CreateElement("backgroundImage");
                        Base64Codec codec=new Base64Codec();
                        MemoryStream ms=new MemoryStream();

                        // The image is stored as JPEG inside a Base64 element; the setter decodes
                        // it with new Bitmap.
                        backgroundImage.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);
                        backgroundImageElement.InnerText = codec.Encode(ms.GetBuffer());
                        groupElement.AppendChild(backgroundImageElement);
                    }

					if(!enabled)
                    {
                        groupElement.SetAttribute("enabled", enabled.ToString());
                    }

                    // This is written even when it is -1, so a reload can tell that there was no
                    // selection.
                    groupElement.SetAttribute("itemSelected", selectedIndex.ToString());

                    // Only string tags survive a save, because other tag objects cannot be
                    // restored from an attribute.
                    if(tag is string && tag.ToString().Length > 0)
                    {
                        groupElement.SetAttribute("tag", tag.ToString());
                    }

					groupElement.SetAttribute("view", view.ToString());
                    
					if(!visible)
                    {
                        groupElement.SetAttribute("visible", visible.ToString());
                    }

                    root.AppendChild(groupElement);

                    foreach(Item item in items)
					{
						if(item != null)
						{
							XmlElement itemElement = xd.CreateElement("item");
							itemElement.SetAttribute("text", item.text);
							itemElement.SetAttribute("toolTip", item.toolTipText);
							
							if(item.bold)
							{
								itemElement.SetAttribute("bold", item.bold.ToString());
							}

							if(!item.enabled)
							{
								itemElement.SetAttribute("enabled", item.enabled.ToString());
							}

							// The item colour is written only when it differs from the parent's
							// itemForeColor, which matches ShouldSerializeForeColor.
							if(item.ForeColor != parent.itemForeColor)
							{
								itemElement.SetAttribute("foreColor", item.ForeColor.ToArgb().ToString());
							}

							if(item.largeImageIndex > -1)
							{
								itemElement.SetAttribute("largeImageIndex", item.largeImageIndex.ToString());
							}

							if(item.smallImageIndex > -1)
							{
								itemElement.SetAttribute("smallImageIndex", item.smallImageIndex.ToString());
							}

							// Non-string item tags are not saved.
							if(item.Tag is string)
							{
								itemElement.SetAttribute("tag", item.Tag.ToString());
							}

							if(!item.visible)
							{
								itemElement.SetAttribute("visible", item.visible.ToString());
							}

							groupElement.AppendChild(itemElement);
                        }
                    }

                    return xd;
                }
                set
                {
                    // A missing or empty "version" attribute makes the Version constructor throw.
                    // A file written by a newer control version is rejected below, while an equal
                    // or older one is accepted.
                    Version fileVersion= new Version(parent.GetAttributeOrDefault(value.DocumentElement, "version", ""));

					if(fileVersion > parent.Version)
					{
						throw new Exception("Unexpected Xml version attribute \""+fileVersion.ToString()+"\" - expecting at most \""+parent.Version.ToString()+"\"");
					}

					XmlElement groupElement;

					try
                    {
                        // Only the first "group" element anywhere in the document is read. Any
                        // further groups in the same document are ignored.
                        groupElement = (XmlElement)value.SelectNodes("//group")[0];
                    }
					catch(Exception ex)
					{
                        throw ex;
                    }
					
					// Colours are stored as signed ARGB integers, so opaque red is written as
					// -65536 and read back through Convert.ToInt32 and Color.FromArgb. A missing
					// attribute restores Transparent, which mirrors the getter leaving out
					// Transparent colours.
					string itemString = parent.GetAttributeOrDefault(groupElement, "backColor", "");

					if(itemString.Length > 0)
					{
						backColor = Color.FromArgb(Convert.ToInt32(itemString));
					}
					else
					{
						backColor = Color.Transparent;
					}

					itemString = parent.GetAttributeOrDefault(groupElement, "backColorTo", "");

					if(itemString.Length > 0)
					{
						backColorTo = Color.FromArgb(Convert.ToInt32(itemString));
					}
					else
					{
						backColorTo = Color.Transparent;
					}
					
					// Parsing ignores case and defaults to Solid, matching the getter, which
					// writes the attribute only for non-Solid styles.
					backFillStyle = (FillStyle)Enum.Parse(typeof(FillStyle), parent.GetAttributeOrDefault(groupElement, "backFillStyle", "Solid"), true);

					if(groupElement.SelectNodes("backgroundImage").Count > 0)
                    {
                        Base64Codec codec = new Base64Codec();

                        // The element holds the Base64 text of the JPEG bytes that the getter
                        // saved, and it is decoded back into a new Bitmap here.
                        MemoryStream imageStream = new MemoryStream(codec.Decode(groupElement.SelectSingleNode("backgroundImage").InnerText));

                        // The image it replaces belongs to this group, as in the BackgroundImage setter.
                        if(backgroundImage != null)
                            backgroundImage.Dispose();
                        backgroundImage = new Bitmap(imageStream);
                    }

					// The getter writes "False" only for disabled groups. Convert.ToBoolean reads
					// the bool.ToString form in any case, and a missing attribute means enabled.
					enabled = Convert.ToBoolean(parent.GetAttributeOrDefault(groupElement, "enabled", "True"));
					// A tag is replaced only when the attribute is present and non-empty.
					// Otherwise the existing tag is kept.
					itemString = parent.GetAttributeOrDefault(groupElement, "tag", "");

					if(itemString.Length > 0)
					{
						tag = itemString;
					}

					text = parent.GetAttributeOrDefault(groupElement, "text", "");
					// When no tooltip is stored, it defaults to the text, which is the same
					// pairing the getter relies on when it writes both.
					toolTipText = parent.GetAttributeOrDefault(groupElement, "toolTip", text);
					view = (ButtonBarView)Enum.Parse(typeof(ButtonBarView), parent.GetAttributeOrDefault(groupElement, "view", "LargeIcons"), true);
					visible = Convert.ToBoolean(parent.GetAttributeOrDefault(groupElement, "visible", "True"));
					// Existing items are dropped before the stored ones are rebuilt, so loading
					// replaces the group's content rather than merging into it.
					items.Clear();

					foreach(XmlElement itemElement in groupElement.SelectNodes("item"))
					{
						if(itemElement.Name == "item")
						{
							Item item=new Item();
                            
							item.bold = Convert.ToBoolean(parent.GetAttributeOrDefault(itemElement, "bold", "False"));
							// A missing foreColor, which the getter leaves out when the colour equals
							// the control's ItemForeColor, gives the item that colour itself, so the
							// item goes on following it.
							itemString = parent.GetAttributeOrDefault(itemElement, "foreColor", "");
							item.foreColor = itemString.Length > 0 ? Color.FromArgb(Convert.ToInt32(itemString)) : parent.ItemForeColor;
							itemString = parent.GetAttributeOrDefault(itemElement, "tag", "");

							if(itemString.Length > 0)
							{
								item.Tag = itemString;
							}

							item.text = parent.GetAttributeOrDefault(itemElement, "text", "");
							item.toolTipText = parent.GetAttributeOrDefault(itemElement, "toolTip", item.text);
							item.visible = Convert.ToBoolean(parent.GetAttributeOrDefault(itemElement, "visible", "True"));
							// Image indexes default to -1, meaning no image. The getter writes
							// them only when they are 0 or greater.
							item.largeImageIndex = Convert.ToInt32(parent.GetAttributeOrDefault(itemElement, "largeImageIndex", "-1"));
							item.smallImageIndex = Convert.ToInt32(parent.GetAttributeOrDefault(itemElement, "smallImageIndex", "-1"));
                            
							items.Add(item);
							// Set once added, because adding the first item selects it and a
							// disabled item refuses selection.
							item.enabled = Convert.ToBoolean(parent.GetAttributeOrDefault(itemElement, "enabled", "True"));
                        }
                    }

					{
						// The getter always writes itemSelected, using -1 when nothing is
						// selected. Any out-of-range value, -1 included, leaves the selection as
						// the item rebuild left it.
						int index = Convert.ToInt32(parent.GetAttributeOrDefault(groupElement, "itemSelected", "0"));

						if(index > -1 && index < items.Count)
						{
                            SelectedItem = items[index];
                        }

						// A forced bitmap refresh is needed because the fields above were written
						// directly, bypassing the property setters that normally refresh.
						RefreshGroup(true);
                    }
                }
            }

			#endregion

			#endregion

			#region Variables

			private object reserved;
			
			// The color of the item container.
			internal Color backColor;
		
			// The second colour of the item container, if being filled with a gradient.
			internal Color backColorTo;

			// The fill style of the background, e.g. Solid, Gradient, Texture.
			internal FillStyle backFillStyle;

			// The background image for the container.
			private Image backgroundImage;

			// An associated control.
			internal Control childControl;

			internal Bitmap cachedBitmap;
			internal Rectangle cachedBounds;
			internal long dragTimerTick;

			// Whether the group is enabled or disabled.
			internal bool enabled;

			// Used for the flashing timer.
			internal bool flashOn;
			private Timer flashTimer;

			// The cached image of the group.
			internal Bitmap groupImage;

			// The items belonging to this group.
			internal ItemCollection items;

			// The currently selected item.
			internal int selectedIndex;
			internal ItemState state;

			internal bool hoverOnHeader;

			// Set while the Visual Studio style scroll arrow sits beside this group's header.
			internal bool hasScrollArrows;

			// Action groups are never selected by scrolling to or dragging over them.
			internal bool isActionGroup;

			// Reset when the selection changes; the scroll offset itself is kept by the bar.
			internal int scrollPosition;

			// A reference to the buttonbar that owns the group.
			private ButtonBar parent;

			// Whether or not the group is selected.
			internal bool selected;

			// An object attached to the group as a tag.
			private object tag;

			// The header text for the group.
			private string text;

			// The text for the tool tip for this group.
			internal string toolTipText;

			// Whether to show large or small icons.
			internal ButtonBarView view;

			//Whether or not a group is visible.
			private bool visible;

			#endregion
		}

		#endregion

		#region Item

        /// <summary>
		/// An item is an object that represents a button within a group.
		/// </summary>
		[Description("Item is an object that represents a button within a group."),
		ToolboxItem(false),
		DefaultProperty("Text"),
        DesignTimeVisible(false),
        TypeConverter(typeof(ItemConverter))]
		public sealed class Item : ICloneable, IDisposable
		{
			#region Constructors

			#region Item()

			public Item()
			{
				bold = false;
				enabled = true;
				foreColor = Color.Empty;
				largeImageIndex = -1;
				mouseOver = false;
				parent = null;
				smallImageIndex = -1;
				selected = false;
				tag = null;
				text = "";
				toolTipText = "";
				visible = true;
				state = ItemState.None;
				extraFlag = false;
			}

			#endregion

			#region Item(string)
            
            /// <summary>
            /// This constructor repeats the defaults of Item() rather than chaining to it, so any
            /// new field must be initialised in both.
            /// </summary>
            public Item(string itemText)
			{
				bold = false;
				enabled = true;
				foreColor = Color.Empty;
				largeImageIndex = -1;
				mouseOver = false;
				parent = null;
				smallImageIndex = -1;
				selected = false;
				tag = null;
				text = "";
				toolTipText = "";
				visible = true;
				state = ItemState.None;
				extraFlag = false;

                text = itemText;
                toolTipText = itemText;
            }

			#endregion

			#region Item(string, int, int)

			public Item(string itemText, int itemLargeImageIndex, int itemSmallImageIndex) : this(itemText)
			{
				largeImageIndex = itemLargeImageIndex;
				smallImageIndex = itemSmallImageIndex;
			}

			#endregion

			#region Item(string, int, int, string)

			public Item(string itemText, int itemLargeImageIndex, int itemSmallImageIndex, string itemToolTipText) : this(itemText, itemLargeImageIndex, itemSmallImageIndex)
			{
				toolTipText = itemToolTipText;
			}

			#endregion
            
            #region Item(string, int, int, Color)
            
			public Item(string itemText, int itemLargeImageIndex, int itemSmallImageIndex, Color itemColor) : this(itemText, itemLargeImageIndex, itemSmallImageIndex)
			{
				foreColor = itemColor;
			}

			#endregion

			#region Item(string, int, int, Color, string)
            
			public Item(string itemText, int itemLargeImageIndex, int itemSmallImageIndex, Color itemColor, string itemToolTipText) : this(itemText, itemLargeImageIndex, itemSmallImageIndex, itemToolTipText)
			{
				foreColor = itemColor;
			}

			#endregion

			#region Item(string, int, int, Color, string, bool, bool, object, bool)
            
			public Item(string itemText, int itemLargeImageIndex, int itemSmallImageIndex, Color itemColor, string itemToolTipText, bool itemBold, bool itemEnabled, object itemTag, bool itemVisible) : this(itemText, itemLargeImageIndex, itemSmallImageIndex, itemColor, itemToolTipText)
			{
				bold = itemBold;
				enabled = itemEnabled;
				tag = itemTag;
				visible = itemVisible;
			}

			#endregion

			#endregion

			#region Methods

			#region IDisposable.Dispose()

			/// <summary>
            /// The Item is being disposed.
            /// </summary>
            void IDisposable.Dispose()
			{
                parent = null;
			}

			#endregion

			#region Clone()

			/// <summary>
            /// Creates an identical copy of the Item.
            /// </summary>
            [Description("Creates an identical copy of the item.")]
            public Item Clone()
			{
                ICloneable cloneable=this;

				return (Item)cloneable.Clone();
            }

			#endregion

			#region ICloneable.Clone()

			/// <summary>
            /// Creates an identical copy of the Item.
            /// </summary>
            [Description("Creates an identical copy of the item.")]
            object ICloneable.Clone()
			{
                // The tag is copied by reference, and the clone has no group.
                return new Item(text, largeImageIndex, smallImageIndex, foreColor, toolTipText, bold, enabled, tag, visible);
            }

			#endregion

			#region AssignGroup

			[ObfuscationAttribute(Exclude = false)]
            internal void AssignGroup(Group value)
            {
                parent = value;

                Exception tooManyItems = new Exception("Only 6 items can be added in the trial version, with a maximum of 4 per group.");

				// The check dereferences the group, so AssignGroup must never be called with null.
				if(parent.Parent != null)
				{
					int i=0;

					foreach(Group group in parent.Parent.groupCollection)
					{
						if(group != null)
						{
							i += group.items.Count;
						}
					}

					// The same trial item check runs when an item joins a group: the total item
					// count across all groups of the owning control is compared with twice
					// gapSize. The check is skipped while the group has no parent control.
					if(i == 2 * parent.Parent.gapSize)
					{
						throw tooManyItems;
					}
				}
            }

			#endregion

			#region BeginEdit

			/// <summary>
			/// This places the Item text into edit mode to allow a user to change the text.
			/// </summary>
			[Description("Places the Item text into edit mode to allow a user to change the text.")]
			public void BeginEdit()
			{
				// The item is scrolled into view before the editor opens. Both calls need the item
				// to be in a group that is attached to a control.
				this.EnsureVisible();
				parent.Parent.BeginEdit(this);
			}

			#endregion

			#region EnsureVisible

            /// <summary>
			/// Ensures that the item is visible within the control, scrolling the contents of the
			/// parent Group if necessary.
			/// </summary>
			[Description("Ensures that the item is visible within the control, scrolling the contents of the parent Group if necessary.")]
			public void EnsureVisible()
			{
				parent.Parent.ScrollToItem(this);
			}

			#endregion

			#endregion

			#region Properties

			#region Font

			internal Font Font
			{
				// Requires the item to be in a group that is attached to a control.
				get
				{
					// The control's font is cloned, so the caller owns the returned Font and
					// should dispose it. A new Font is built only when the bold flag differs from
					// the control font. Italic, Strikeout and Underline are kept in either case.
					Font font = (Font)parent.Parent.ItemFont.Clone();

					if(bold != font.Bold)
					{
						FontStyle style = FontStyle.Regular;

						if(bold)
						{
							style |= FontStyle.Bold;

							if(font.Italic)
							{
								style |= FontStyle.Italic;
							}
							
							if(font.Strikeout)
							{
								style |= FontStyle.Strikeout;
							}
							
							if(font.Underline)
							{
								style |= FontStyle.Underline;
							}
						}
						else
						{
							if(font.Italic)
							{
								style |= FontStyle.Italic;
							}
							
							if(font.Strikeout)
							{
								style |= FontStyle.Strikeout;
							}
							
							if(font.Underline)
							{
								style |= FontStyle.Underline;
							}
						}

						// The clone only served as the prototype of the new font.
						Font styledFont = new Font(font, style);
						font.Dispose();
						return styledFont;
					}
					else
					{
						return font;
					}
				}
			}
			#endregion
            
			#region Bold

			/// <summary>
            /// Gets/sets whether an item is shown in bold text.
            /// </summary>
            [Description("Gets or sets a value indicating whether the item is shown with bold text."),
			Category("Appearance"),
			DefaultValue(false)]
			public bool Bold
			{
                get
                {
                    return bold;
                }
                set
                {
                    bold = value;

                    if(parent != null)
                    {
                        parent.RefreshGroup(true);
                    }
                }
			}
            
			#endregion
         
			#region Enabled

			/// <summary>
            /// Gets/sets whether an item is enabled or disabled.
            /// </summary>
            [Description("Gets or sets a value indicating whether the item is enabled."),
            Category("Behavior"),
			DefaultValue(true)]
			public bool Enabled
			{
                get
                {
                    return enabled;
                }
                set
                {
                    enabled = value;

                    if(parent != null)
                    {
                        parent.RefreshGroup(true);
                    }
                }
			}

			#endregion
         
			#region ForeColor

			/// <summary>
            /// Gets/sets the ForeColor for the item text.
            /// </summary>
            [Description("Gets or sets the foreground color of the item's text."),
            Category("Appearance")]
			public Color ForeColor
			{
				get
				{
                    return foreColor;
				}
				set
				{
                    if(foreColor != value)
                    {
                        foreColor = value;

                        if(parent != null)
                        {
                            parent.RefreshGroup(true);
                        }
                    }
				}
			}

			/// <summary>
            /// Design time support
            /// </summary>
            [EditorBrowsable(EditorBrowsableState.Advanced)]
			public void ResetForeColor()
			{
				if(parent != null && parent.Parent != null)
				{
					// Resetting sets the colour back to the control's itemForeColor, which is
					// the same value ShouldSerializeForeColor compares against.
					ForeColor = parent.Parent.itemForeColor;
				}
			}

			/// <summary>
			/// Design time support
			/// </summary>
			[EditorBrowsable(EditorBrowsableState.Advanced)]
			public bool ShouldSerializeForeColor()
			{
				if(parent != null && parent.Parent != null)
				{
					return (foreColor != parent.Parent.itemForeColor);
				}
				else
				{
					// An item that is not in a group on a bar always serializes its colour,
					// because there is no default to compare with.
					return true;
				}
			}

			#endregion
         
			#region LargeImageIndex

			/// <summary>
			/// Gets/sets the index value of the large image to be displayed on the item.
			/// </summary>
            [Description("Gets or sets the index value of the large image assigned to the item."),
			DefaultValue(-1),
			EditorAttribute(typeof(ItemImageIndexEditor), typeof(UITypeEditor)),
			TypeConverter(typeof(ItemImageConverter))]
			public int LargeImageIndex
			{
                get
                {
					// An out-of-range index is clamped to the last image on read, while the stored
					// value is left unchanged. For example, 7 with five images reads as 4. An
					// empty image list reads as -1.
					if(parent != null && parent.Parent != null)
					{
						if(largeImageIndex != -1 && parent.Parent.largeImageList != null)
						{
							if(largeImageIndex >= parent.Parent.largeImageList.Images.Count)
							{
								return parent.Parent.largeImageList.Images.Count - 1;
							}
						}
					}
                    
					return largeImageIndex;
                }
                set
                {
                    // -1 means no image, so anything below it is rejected.
                    if(value < -1)
                    {
						throw new ArgumentOutOfRangeException("value", value, "value cannot be less than -1.");
                    }
                    else
                    {
                        largeImageIndex = value;

                        if(parent != null)
                        {
                            parent.RefreshGroup(true);
                        }
                    }
                }
			}
			#endregion

			#region SmallImageIndex

			/// <summary>
			/// Gets/sets the index value of the small image to be displayed on the item.
			/// </summary>
			[Description("Gets or sets the index value of the small image assigned to the item."),
            DefaultValue(-1),
			EditorAttribute(typeof(ItemImageIndexEditor), typeof(UITypeEditor)),
			TypeConverter(typeof(ItemImageConverter))]
			public int SmallImageIndex
			{
                get
                {
                    // This is clamped the same way as LargeImageIndex, and the stored value is
                    // kept as it is.
                    if(parent != null && parent.Parent != null)
                    {
						if(smallImageIndex != -1 && parent.Parent.smallImageList != null)
						{
							if(smallImageIndex >= parent.Parent.smallImageList.Images.Count)
							{
								return parent.Parent.smallImageList.Images.Count - 1;
							}
						}
                    }

					return smallImageIndex;
                }
                set
                {
                    if(value < -1)
                    {
                        throw new ArgumentOutOfRangeException("value", value, "value cannot be less than -1.");
                    }
                    else
                    {
						smallImageIndex = value;

                        if(parent != null)
                        {
                            parent.RefreshGroup(true);
                        }
                    }
                }
			}

			#endregion
          
			#region Parent

			/// <summary>
            /// Gets the group that an item is assigned to.
            /// </summary>
            [Description("Gets the group control that the item is assigned to."),
			Category("Misc"),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			DefaultValue((string)null),
			Browsable(false)]
			public Group Parent
			{
                get
				{
                    return parent;
                }
            }

			#endregion
         
			#region Selected

			/// <summary>
            /// Gets/sets whether an item is selected or not.
            /// </summary>
            [Description("Gets or sets a value indicating whether the item is currently selected."),
            Category("Appearance"),
			DefaultValue(false)]
			public bool Selected
			{
				get
				{
					return selected;
				}
				set
				{
					if(selected != value)
					{
						// A disabled item throws on any change to its selection, including being
						// deselected.
						if(!enabled)
						{
							throw new Exception("This item cannot be selected because it is not enabled.");
						}
						else
						{
							selected = value;

							if(parent != null)
							{
								if(selected)
								{
									// The group performs the exclusive selection first.
									// SyncItemSelection then makes sure some item stays selected,
									// so deselecting the only selected item reselects the first
									// item.
									parent.SelectedItem = this;
								}
								
								parent.SyncItemSelection(this);
							}
						}
					}
				}
			}

			#endregion

			#region Tag

			/// <summary>
            /// Gets/sets an item's Tag.
            /// </summary>
            [Description("Gets or sets the object that contains data about the item."),
            Category("Data"),
			DefaultValue((string)null),
			TypeConverter(typeof(System.ComponentModel.StringConverter))]
			public object Tag
			{
                get
                {
                    return tag;
                }
                set
                {
                    tag = value;
                }
			}

			#endregion

			#region Text

			/// <summary>
            /// Gets/sets the text displayed on the item.
            /// </summary>
            [Description("Gets or sets the text displayed on the item."),
            Category("Appearance"),
			DefaultValue(""),
			RefreshProperties(RefreshProperties.All),
			Localizable(true)]
			public string Text
			{
				get
				{
                    return text;
				}
				set
				{
                    if(text != value)
                    {
                        if(toolTipText == text)
                        {
                            toolTipText = value;
						}

						text = value;

                        if(parent != null)
						{
							parent.RefreshGroup(true);
                        }
                    }
				}
			}

			#endregion

			#region ToolTipText

            /// <summary>
            /// Gets/sets the tool tip text for the item.
            /// </summary>
            [Description("Gets or sets the text that appears as a tool tip for the item."),
            Category("Appearance"),
			Localizable(true)]
			public string ToolTipText
			{
				get
				{
                    return toolTipText;
				}
				set
				{
					toolTipText = value;
				}
			}

			/// <summary>
            /// Design time support
            /// </summary>
            [EditorBrowsable(EditorBrowsableState.Advanced)]
            [Description("Design time support")]
			public bool ShouldSerializeToolTipText()
			{
                return toolTipText != text;
			}

			#endregion
            
			#region Visible

			/// <summary>
            /// Gets/sets whether an item is visible or not.
            /// </summary>
            [Description("Gets or sets a value indicating whether the item is visible."),
            Category("Behavior"),
			DefaultValue(true)]
			public bool Visible
			{
                get
                {
                    return visible;
                }
                set
                {
                    visible = value;

                    if(parent != null)
                    {
                        parent.RefreshGroup(true);
                    }
                }
			}

			#endregion

			#region Image

			/// <summary>
			/// Gets the Image for the item.
			/// </summary>
			[Description("Gets the Image for the item."),
			Browsable(false)]
			public Image Image
			{
				get
				{
					if(parent != null && parent.Parent != null)
					{
						Image image = null; // the image to be returned.

						// The large view prefers the large list unless the bar uses the
						// VisualStudio style. Each branch falls back to the other list when no
						// image is found. Bad indexes are swallowed and give null.
						if(parent.View == ButtonBarView.LargeIcons && parent.Parent.barStyle != ButtonBarStyle.VisualStudio)
						{
							if(largeImageIndex > -1 && parent.Parent.largeImageList != null)
							{
								try
								{
									image = parent.Parent.largeImageList.Images[largeImageIndex];
								}
								catch{}
							}
							
							if(image == null)
							{
								if(smallImageIndex > -1 && parent.Parent.smallImageList != null)
								{
									try
									{
										image = parent.Parent.smallImageList.Images[smallImageIndex];
									}
									catch{}
								}
							}
						}
						else
						{
							if(smallImageIndex > -1 && parent.Parent.smallImageList != null)
							{
								try
								{
									image = parent.Parent.smallImageList.Images[smallImageIndex];
								}
								catch{}
							}
							
							if(image == null)
							{
								if(largeImageIndex > -1 && parent.Parent.largeImageList != null)
								{
									try
									{
										image = parent.Parent.largeImageList.Images[largeImageIndex];
									}
									catch{}
								}
							}
						}

						return image;
					}
					else
					{
						return null;
					}
				}
			}

			#endregion

			#endregion

			#region Variables

			// Whether an item has bold text.
			internal bool bold;

			// Is the item enabled or disabled.
			internal bool enabled;

			// The foreground color of item text.
			internal Color foreColor;

			// The image index in the large imagelist for this item.
			internal int largeImageIndex;

			// Whether the mouse is over the item.
			internal bool mouseOver;

			// A reference to the group that the item is in.
			internal Group parent;

			// The image index in the small imagelist for this item.
			internal int smallImageIndex;

			// Whether or not the item is selected.
			internal bool selected;

			// An object attached to the item as a tag.
			private object tag;

			// The text displayed on the item.
			internal string text;

			// The text for the tool tip for this item.
			internal string toolTipText;

			// Whether or not the item is visible.
			internal bool visible;

			// The current state of the item.
			internal ItemState state;

			// The item and its text, laid out in the coordinates of the group's items image.
			internal Rectangle bounds;
			internal Rectangle textBounds;

			private bool extraFlag;

			#endregion
		}

		#endregion
    }
}
