/*
 * Provides the designer's type converters for the button bar's items, groups and image-index
 * properties. The collection, group and item converters turn their object into a short display
 * string for the property grid. The group and item converters also build an InstanceDescriptor
 * that tells the code serializer which constructor to call. Each tests the object's state against
 * a ladder of conditions and picks the shortest constructor able to carry that state, falling back
 * to the full constructor when the state is not at its defaults. ItemImageConverter lists the
 * image indexes offered for an item's Large and Small image properties, taken from the owning
 * bar's image lists.
 */
using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Reflection;
using System.Globalization;

namespace GallaVio.Windows.Controls
{
	public partial class ButtonBar : Control
	{
		#region ItemCollectionConverter Class
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal class ItemCollectionConverter : CollectionConverter
		{
			public ItemCollectionConverter()
				: base()
			{
			}

			/// <summary>
			/// Adding string lets the property grid show a summary in place of the collection; any
			/// other target type is decided by CollectionConverter.
			/// </summary>
			public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
			{
				if (destinationType == typeof(string))
					return true;
				else
					return base.CanConvertTo(context, destinationType);
			}

			/// <summary>
			/// For example, a collection holding 3 items is shown as "(3 Items)". Other values, or
			/// other target types, go to the base converter.
			/// </summary>
			public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
			{
				if (destinationType == null)
					throw new ArgumentNullException("destinationType");

				if (value is ButtonBar.ItemCollection)
				{
					ButtonBar.ItemCollection items = (ButtonBar.ItemCollection)value;

					if (destinationType == typeof(string))
					{
						return "(" + items.Count.ToString() + " Items)";
					}
				}

				return base.ConvertTo(context, culture, value, destinationType);
			}
		}
		#endregion

		#region GroupConverter Class
		internal partial class GroupConverter : ComponentConverter
		{
			/// <summary>
			/// Each descriptor is built with isComplete set to true, so the serializer writes only
			/// the constructor call. Any state the chosen constructor does not take is therefore
			/// not written, and the guards below must send such state to the full constructor.
			/// </summary>
			public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
			{
				try
				{
					if (destinationType == null)
						throw new ArgumentNullException("destinationType");

					if (value is Group)
					{
						Group group = (Group)value;

						if (destinationType == typeof(string))
						{
							return "Group: {" + group.Text + "}";
						}
						else if (destinationType == typeof(InstanceDescriptor))
						{
							// The short constructors cannot carry a disabled or hidden state, a
							// tag, a background image, back colours, a fill style or a font, so
							// any of these forces the full 13-argument constructor.
							if (group.Enabled &&
								group.Tag == null &&
								group.Visible &&
								group.BackgroundImage == null)
							{
								// A back colour counts as default when it is Transparent or Empty,
								// but the gradient end colour must be exactly Transparent and the
								// fill Solid.
								if ((group.backColor == Color.Transparent || group.backColor == Color.Empty) && group.backColorTo == Color.Transparent && group.backFillStyle == FillStyle.Solid)
								{
									// Only the full constructor accepts a child control.
									if (group.childControl == null)
									{
										// With no items, three short forms are chosen by view and
										// tooltip.
										if (group.Items.Count == 0)
										{
											// For example, a group with Text "Mail", the
											// LargeIcons view and no tooltip serializes as new
											// Group("Mail").
											if (group.View == ButtonBarView.LargeIcons &&
												!group.ShouldSerializeToolTipText())
											{
												ConstructorInfo info0 = typeof(Group).GetConstructor(new Type[] { typeof(string) });
												if (info0 != null)
												{
													return new InstanceDescriptor(info0, new object[] { group.Text }, true);
												}
											}
											else if (group.ShouldSerializeToolTipText())
											{
												// A tooltip forces this form, which writes the view
												// even when it is LargeIcons.
												ConstructorInfo info0 = typeof(Group).GetConstructor(new Type[] { typeof(string), typeof(string), typeof(ButtonBarView) });
												if (info0 != null)
												{
													return new InstanceDescriptor(info0, new object[] { group.Text, group.ToolTipText, group.View }, true);
												}
											}
											else
											{
												// Reached with a view other than LargeIcons and no
												// tooltip to write.
												ConstructorInfo info0 = typeof(Group).GetConstructor(new Type[] { typeof(string), typeof(ButtonBarView) });
												if (info0 != null)
												{
													return new InstanceDescriptor(info0, new object[] { group.Text, group.View }, true);
												}
											}
										}
										else
										{
											// The constructors take Item[], so the collection is
											// copied into an array. selectedIndex travels with the
											// items because it only has meaning against them.
											Item[] items = new Item[group.Items.Count];
											group.Items.CopyTo(items, 0);

											if (group.View == ButtonBarView.LargeIcons && !group.ShouldSerializeToolTipText())
											{
												ConstructorInfo info0 = typeof(Group).GetConstructor(new Type[] { typeof(string), typeof(int), typeof(Item[]) });
												if (info0 != null)
												{
													return new InstanceDescriptor(info0, new object[] { group.Text, group.selectedIndex, items }, true);
												}
											}
											else if (group.ShouldSerializeToolTipText())
											{
												ConstructorInfo info0 = typeof(Group).GetConstructor(new Type[] { typeof(string), typeof(string), typeof(ButtonBarView), typeof(int), typeof(Item[]) });
												if (info0 != null)
												{
													return new InstanceDescriptor(info0, new object[] { group.Text, group.ToolTipText, group.View, group.selectedIndex, items }, true);
												}
											}
											else
											{
												ConstructorInfo info0 = typeof(Group).GetConstructor(new Type[] { typeof(string), typeof(ButtonBarView), typeof(int), typeof(Item[]) });
												if (info0 != null)
												{
													return new InstanceDescriptor(info0, new object[] { group.Text, group.View, group.selectedIndex, items }, true);
												}
											}
										}
									}
								}
							}

							{
								// Also reached when a short-form constructor lookup returns null,
								// because control then falls out of the nested blocks to this
								// point.
								ConstructorInfo info0 = typeof(Group).GetConstructor(new Type[] { typeof(string), typeof(string), typeof(ButtonBarView), typeof(Color), typeof(Color), typeof(FillStyle), typeof(Image), typeof(bool), typeof(object), typeof(bool), typeof(int), typeof(Control), typeof(Item[]) });
								if (info0 != null)
								{
									object[] args = new object[13];
									args[0] = group.Text;
									args[1] = group.ToolTipText;
									args[2] = group.View;
									args[3] = group.backColor;
									args[4] = group.backColorTo;
									args[5] = group.backFillStyle;
									args[6] = group.BackgroundImage;
									args[7] = group.Enabled;
									args[8] = group.Tag;
									args[9] = group.Visible;
									args[10] = group.selectedIndex;
									args[11] = group.childControl;

									// An empty item list is passed as null rather than as an empty
									// array.
									if (group.Items.Count > 0)
									{
										Item[] items = new Item[group.Items.Count];
										group.Items.CopyTo(items, 0);
										args[12] = items;
									}
									else args[12] = null;

									return new InstanceDescriptor(info0, args, true);
								}
							}
						}
					}

					// Values that are not groups, other target types, and a missing full
					// constructor are all handled by ComponentConverter.
					return base.ConvertTo(context, culture, value, destinationType);
				}
				catch (Exception error)
				{
					throw error;
				}
			}
		}
		#endregion

		#region ItemConverter Class
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal class ItemConverter : ExpandableObjectConverter
		{
			public ItemConverter()
				: base()
			{
			}

			/// <summary>
			/// Reporting InstanceDescriptor here is what lets the code serializer ask ConvertTo for
			/// a constructor call.
			/// </summary>
			public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
			{
				if (destinationType == typeof(InstanceDescriptor) || destinationType == typeof(string))
					return true;
				else return base.CanConvertTo(context, destinationType);
			}

			/// <summary>
			/// Produces "Item: {Text}" for display, or an InstanceDescriptor chosen by the same
			/// shortest-constructor ladder used for groups, with isComplete set to true.
			/// </summary>
			public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
			{
				try
				{
					if (destinationType == null)
						throw new ArgumentNullException("destinationType");

					if (value is Item)
					{
						Item item = (Item)value;

						if (destinationType == typeof(string))
						{
							return "Item: {" + item.Text + "}";
						}
						else if (destinationType == typeof(InstanceDescriptor))
						{
							// Bold, disabled, tagged or hidden items can only be written by the
							// 9-argument constructor below.
							if (item.Bold == false &&
								item.Enabled == true &&
								item.Tag == null &&
								item.Visible == true)
							{
								// Each tooltip form writes both image indexes, even when they are
								// -1.
								if (item.ShouldSerializeToolTipText())
								{
									// A non-default fore colour is written together with both
									// image indexes and the tooltip.
									if (item.ShouldSerializeForeColor())
									{
										ConstructorInfo info0 = typeof(Item).GetConstructor(new Type[] { typeof(string), typeof(int), typeof(int), typeof(Color), typeof(string) });
										if (info0 != null)
										{
											return new InstanceDescriptor(info0, new object[] { item.Text, item.LargeImageIndex, item.SmallImageIndex, item.ForeColor, item.toolTipText }, true);
										}
									}
									else
									{
										ConstructorInfo info0 = typeof(Item).GetConstructor(new Type[] { typeof(string), typeof(int), typeof(int), typeof(string) });
										if (info0 != null)
										{
											return new InstanceDescriptor(info0, new object[] { item.Text, item.LargeImageIndex, item.SmallImageIndex, item.toolTipText }, true);
										}
									}
								}
								else
								{
									if (item.ShouldSerializeForeColor())
									{
										ConstructorInfo info0 = typeof(Item).GetConstructor(new Type[] { typeof(string), typeof(int), typeof(int), typeof(Color) });
										if (info0 != null)
										{
											return new InstanceDescriptor(info0, new object[] { item.Text, item.LargeImageIndex, item.SmallImageIndex, item.ForeColor }, true);
										}
									}
									else if (item.LargeImageIndex == -1 && item.SmallImageIndex == -1)
									{
										ConstructorInfo info0 = typeof(Item).GetConstructor(new Type[] { typeof(string) });
										if (info0 != null)
										{
											return new InstanceDescriptor(info0, new object[] { item.Text }, true);
										}
									}
									else
									{
										// Used when at least one image index is set, so both
										// indexes are written.
										ConstructorInfo info0 = typeof(Item).GetConstructor(new Type[] { typeof(string), typeof(int), typeof(int) });
										if (info0 != null)
										{
											return new InstanceDescriptor(info0, new object[] { item.Text, item.LargeImageIndex, item.SmallImageIndex }, true);
										}
									}
								}
							}

							{
								// Used for non-default flags and also when any short-form
								// constructor lookup returns null. ForeColor and the tooltip are
								// written here even when they are at their defaults.
								ConstructorInfo info0 = typeof(Item).GetConstructor(new Type[] { typeof(string), typeof(int), typeof(int), typeof(Color), typeof(string), typeof(bool), typeof(bool), typeof(object), typeof(bool) });
								if (info0 != null)
								{
									object[] args = new object[9];
									args[0] = item.Text;
									args[1] = item.LargeImageIndex;
									args[2] = item.SmallImageIndex;
									args[3] = item.ForeColor;
									args[4] = item.toolTipText;
									args[5] = item.Bold;
									args[6] = item.Enabled;
									args[7] = item.Tag;
									args[8] = item.Visible;

									return new InstanceDescriptor(info0, args, true);
								}
							}
						}
					}

					// Values that are not items, other target types, and a missing constructor are
					// handled by ExpandableObjectConverter.
					return base.ConvertTo(context, culture, value, destinationType);
				}
				catch (Exception error)
				{
					throw error;
				}
			}
		}
		#endregion

		#region ItemImageConverter
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal class ItemImageConverter : ImageIndexConverter
		{
			public ItemImageConverter()
				: base()
			{
			}

			/// <summary>
			/// Returns indexes 0 to n−1 for an image list of n images, followed by -1. For example,
			/// 3 images give {0, 1, 2, -1}, and a missing list gives {-1}. Returns null when the
			/// edited object is not an Item.
			/// </summary>
			public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
			{
				PropertyDescriptor pd = context.PropertyDescriptor;

				ImageList il = null;

				Item item = null;

				try
				{
					if (context.Instance is Item)
					{
						item = (Item)context.Instance;
					}
					else if (context.Instance is object[])
					{
						object[] list = (object[])context.Instance;
						item = (Item)list[0];
					}
				}
				catch { }

				if (item == null)
					return null;

				try
				{
					// The list is chosen by the property's display-name prefix. An item with no
					// group, or a group with no bar, throws here; the throw is swallowed and il
					// stays null.
					if (pd.DisplayName.StartsWith("Large"))
						il = item.Parent.Parent.largeImageList;
					else if (pd.DisplayName.StartsWith("Small"))
						il = item.Parent.Parent.smallImageList;
				}
				catch { }

				// One slot more than the image count is reserved for the "no image" value.
				int count = 1;
				if (il != null)
					count += il.Images.Count;

				int[] imageIndexes = new int[count];

				for (int index = 0; index < count; index++)
				{
					imageIndexes[index] = index;
				}
				// The last slot, which the loop set to count−1, is replaced with -1. With 3
				// images, the 4 slots hold {0, 1, 2, 3} before this step and {0, 1, 2, -1} after
				// it.
				imageIndexes[count - 1] = -1;

				return new TypeConverter.StandardValuesCollection(imageIndexes);
			}
		}
		#endregion
	}
}
