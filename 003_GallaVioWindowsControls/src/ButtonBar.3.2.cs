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
	}
}
