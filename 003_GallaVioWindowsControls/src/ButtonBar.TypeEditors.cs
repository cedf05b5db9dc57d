/*
 * Supplies design-time editors for the button bar's properties. Two of them paint previews in the
 * property grid: a thumbnail of the image an index refers to, and a fill-style swatch drawn in the
 * colours that belong to the edited property. The third opens a modal dialog for picking a WAV
 * file. The painting editors save the context in GetPaintValueSupported and read it later in
 * PaintValue, so they rely on the grid calling those two methods in that order for the same
 * property.
 */
using System;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Reflection;
using GallaVio.Windows.Controls;

namespace GallaVio.Windows.Controls
{
	public partial class ButtonBar : Control
	{
		#region ItemImageIndexEditor
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal class ItemImageIndexEditor : UITypeEditor
		{
			/// <summary>
			/// Set by GetPaintValueSupported. If it is still null when PaintValue runs, the
			/// exception is swallowed and nothing is painted.
			/// </summary>
			ITypeDescriptorContext typeContext = null;

			public ItemImageIndexEditor()
				: base()
			{
			}

			public override bool GetPaintValueSupported(ITypeDescriptorContext context)
			{
				typeContext = context;
				return true;
			}

			public override void PaintValue(PaintValueEventArgs pe)
			{
				Item item = null;

				try
				{
					if (typeContext.Instance is Item)
					{
						item = (Item)typeContext.Instance;
					}
					else if (typeContext.Instance is object[])
					{
						object[] list = (object[])typeContext.Instance;
						item = (Item)list[0];
					}
				}
				catch { }

				if (item == null) return;

				// An index of -1 means no image, so nothing is drawn. Nothing is drawn either for
				// an item outside a group, or in a group outside a bar.
				int imageIndex = (int)pe.Value;
				if (imageIndex > -1 && item.Parent != null)
				{
					if (item.Parent.Parent == null)
						return;

					PropertyDescriptor pd = typeContext.PropertyDescriptor;

					ImageList il = null;
					// Uses the same "Large"/"Small" display-name rule as ItemImageConverter.
					if (pd.DisplayName.StartsWith("Large"))
						il = item.Parent.Parent.largeImageList;
					else if (pd.DisplayName.StartsWith("Small"))
						il = item.Parent.Parent.smallImageList;

					// An index past the end of the list draws nothing, so the grid does not throw
					// on a stale index.
					if (il != null && imageIndex < il.Images.Count)
					{
						pe.Graphics.DrawImage(il.Images[imageIndex], pe.Bounds);
					}
				}
			}
		}
		#endregion

		#region FillStyleEditor
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal class FillStyleEditor : UITypeEditor
		{
			/// <summary>
			/// Set by GetPaintValueSupported and read by PaintValue, as in ItemImageIndexEditor.
			/// </summary>
			ITypeDescriptorContext typeContext = null;

			public FillStyleEditor()
				: base()
			{
			}

			public override bool GetPaintValueSupported(ITypeDescriptorContext context)
			{
				typeContext = context;
				return true;
			}

			public override void PaintValue(PaintValueEventArgs pe)
			{
				ButtonBar buttonBar = null;
				Group group = null;

				try
				{
					if (typeContext.Instance is ButtonBar)
					{
						buttonBar = (ButtonBar)typeContext.Instance;
					}
					else if (typeContext.Instance is Group)
					{
						group = (Group)typeContext.Instance;
					}
					else if (typeContext.Instance is object[])
					{
						object[] list = (object[])typeContext.Instance;
						if (list[0] is ButtonBar)
						{
							buttonBar = (ButtonBar)list[0];
						}
						else if (list[0] is Group)
						{
							group = (Group)list[0];
						}
					}
				}
				catch { }

				// A group takes its owning bar, whose colours and font are used below. The bar is
				// null when the group has no parent.
				if (group != null)
				{
					buttonBar = group.Parent;
				}

				if (buttonBar == null && group == null)
					return;

				FillStyle fill = (FillStyle)pe.Value;

				PropertyDescriptor pd = typeContext.PropertyDescriptor;

				Color back1 = Color.Empty;
				Color back2 = Color.Empty;
				Color fore = Color.Empty;

				// The prefixes below are distinct, so at most one block matches. "Back" matches
				// the bar's or group's own fill style and draws white text. When no prefix
				// matches, the colours stay Empty.
				if (pd.DisplayName.StartsWith("Back"))
				{
					if (group == null)
					{
						back1 = buttonBar.backColor;
						back2 = buttonBar.backColorTo;
					}
					else
					{
						back1 = group.backColor;
						back2 = group.backColorTo;
					}

					fore = Color.White;
				}

				if (pd.DisplayName.StartsWith("GroupBack"))
				{
					back1 = buttonBar.groupBackColor;
					back2 = buttonBar.groupBackColorTo;
					fore = buttonBar.groupForeColor;
				}

				if (pd.DisplayName.StartsWith("GroupDownBack"))
				{
					back1 = buttonBar.groupDownBackColor;
					back2 = buttonBar.groupDownBackColorTo;
					fore = buttonBar.groupDownForeColor;
				}

				if (pd.DisplayName.StartsWith("GroupHoverBack"))
				{
					back1 = buttonBar.groupHoverBackColor;
					back2 = buttonBar.groupHoverBackColorTo;
					fore = buttonBar.groupHoverForeColor;
				}

				if (pd.DisplayName.StartsWith("GroupFlashBack"))
				{
					back1 = buttonBar.groupFlashBackColor;
					back2 = buttonBar.groupFlashBackColorTo;
					fore = buttonBar.groupFlashForeColor;
				}

				if (pd.DisplayName.StartsWith("ItemBack"))
				{
					back1 = buttonBar.itemBackColor;
					back2 = buttonBar.itemBackColorTo;
					fore = buttonBar.itemForeColor;
				}

				if (pd.DisplayName.StartsWith("ItemDownBack"))
				{
					back1 = buttonBar.itemDownBackColor;
					back2 = buttonBar.itemDownBackColorTo;
					fore = buttonBar.itemDownForeColor;
				}

				if (pd.DisplayName.StartsWith("ItemHoverBack"))
				{
					back1 = buttonBar.itemHoverBackColor;
					back2 = buttonBar.itemHoverBackColorTo;
					fore = buttonBar.itemHoverForeColor;
				}

				if (pd.DisplayName.StartsWith("ScrollBack"))
				{
					back1 = buttonBar.scrollBackColor;
					back2 = buttonBar.scrollBackColorTo;
					fore = buttonBar.scrollForeColor;
				}

				// The brush, string format and font are made for each paint and disposed at the
				// end.
				Brush brush = new SolidBrush(fore);

				// The swatch is filled with the edited fill style running between the two colours
				// of the matching property.
				GraphicsHelper.FillGradient(pe.Graphics, pe.Bounds, fill, back1, back2);

				StringFormat sf = new StringFormat(StringFormatFlags.NoWrap);
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;

				// A fixed 6-point size keeps the sample word inside the small preview box.
				// A group not yet on a bar has no bar font, so the default font stands in.
				Font fontText = new Font(buttonBar == null ? Control.DefaultFont.Name : buttonBar.Font.Name, 6.0f);

				pe.Graphics.DrawString("Text", fontText, brush, pe.Bounds, sf);

				brush.Dispose();
				fontText.Dispose();
				sf.Dispose();
			}
		}
		#endregion

		#region SoundFileEditor
		[ObfuscationAttribute(Exclude = true, ApplyToMembers = false)]
		internal class SoundFileEditor : UITypeEditor
		{
			/// <summary>
			/// Created on the first edit and then reused for later edits with this editor instance.
			/// </summary>
			FileDialog fileDialog = null;

			public SoundFileEditor()
				: base()
			{
			}

			public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
			{
				return UITypeEditorEditStyle.Modal;
			}

			/// <summary>
			/// Returns the chosen path when the user presses OK. Otherwise, or when no service
			/// provider is given, the incoming value is returned unchanged.
			/// </summary>
			public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
			{
				if (provider != null)
				{
					if (fileDialog == null)
					{
						fileDialog = new OpenFileDialog();
						fileDialog.Title = "Choose a WAV file";
						fileDialog.Filter = "WAV files (*.wav)|*.wav|All files (*.*)|*.*";
					}

					// Shows the current path in the dialog. A null value becomes an empty string
					// through Convert.ToString.
					fileDialog.FileName = Convert.ToString(value);

					if (fileDialog.ShowDialog() == DialogResult.OK)
					{
						value = fileDialog.FileName;
					}
				}

				return value;
			}
		}
		#endregion
	}
}
