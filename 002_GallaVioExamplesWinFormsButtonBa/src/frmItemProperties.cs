using System;
using System.Windows.Forms;

namespace GallaVio.Examples.WinForms.ButtonBar
{
	/// <summary>
	/// Shows the properties of one ButtonBar item in a property grid, where they can be changed.
	/// </summary>
	public class frmItemProperties : System.Windows.Forms.Form
	{
		private System.Windows.Forms.PropertyGrid propertyGrid1;

		public frmItemProperties(GallaVio.Windows.Controls.ButtonBar.Item item)
		{
			this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
			this.propertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.propertyGrid1.ToolbarVisible = false;
			this.propertyGrid1.SelectedObject = item;
			this.ClientSize = new System.Drawing.Size(300, 360);
			this.Controls.Add(this.propertyGrid1);
			this.ShowInTaskbar = false;
			this.Text = "Item Properties - " + item.Text;
		}
	}
}
