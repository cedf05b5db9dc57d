using System.Windows.Forms;
using System.ComponentModel;

namespace GallaVio.Windows.Controls
{
	public partial class ButtonBar : Control
	{
		/// <summary>
		///    The delegate for simple Group events.
		/// </summary>
		[DescriptionAttribute("The delegate for simple Group events.")]
		public delegate void GroupEventHandler(object sender, GroupEventArgs e);

		/// <summary>
		///    The delegate for simple Item events.
		/// </summary>
		[DescriptionAttribute("The delegate for simple Item events.")]
		public delegate void ItemEventHandler(object sender, ItemEventArgs e);

		/// <summary>
		///    The delegate for the SyncToolTip event.
		/// </summary>
		[DescriptionAttribute("The delegate for the SyncToolTip event.")]
		public delegate void SyncToolTipEventHandler(object sender, SyncToolTipEventArgs e);

		/// <summary>
		///    The delegates for the Group and Item rename, scroll, mouse and drag events.
		/// </summary>
		public delegate void GroupRenamedEventHandler(object sender, GroupRenamedEventArgs e);
		public delegate void GroupScrollEventHandler(object sender, GroupScrollEventArgs e);
		public delegate void GroupMouseEventHandler(object sender, GroupMouseEventArgs e);
		public delegate void GroupDragEventHandler(object sender, GroupDragEventArgs e);
		public delegate void GroupDragStartEventHandler(object sender, GroupDragStartEventArgs e);
		public delegate void ItemRenamedEventHandler(object sender, ItemRenamedEventArgs e);
		public delegate void ItemMouseEventHandler(object sender, ItemMouseEventArgs e);
		public delegate void ItemDragEventHandler(object sender, ItemDragEventArgs e);
		public delegate void ItemDragStartEventHandler(object sender, ItemDragStartEventArgs e);
	}
}
