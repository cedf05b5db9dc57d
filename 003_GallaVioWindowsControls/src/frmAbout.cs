/*
 * Builds a fixed-size modal About dialog entirely in code: a centred label with the product name
 * over a version line, and a single OK button that both Enter and Escape trigger, which closes the
 * dialog with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GallaVio.Windows.Controls
{
	/// <summary>
	/// The About box of the control: the product name and the component version, closed with OK.
	/// </summary>
	internal class frmAbout : Form
	{
		public frmAbout(string product)
		{
			Label lblProduct = new Label();
			// ToString(3) keeps only major.minor.build of the assembly version, so the second line
			// reads like "Version 1.2.0".
			lblProduct.Text = product + Environment.NewLine + "Version " + typeof(ButtonBar).Assembly.GetName().Version.ToString(3);
			lblProduct.TextAlign = ContentAlignment.MiddleCenter;
			lblProduct.SetBounds(10, 10, 260, 60);

			Button btnOK = new Button();
			btnOK.Text = "OK";
			btnOK.DialogResult = DialogResult.OK;
			// The X of 102 centres the 75-pixel button in the 280-pixel client width: (280 − 75) /
			// 2 = 102.5.
			btnOK.SetBounds(102, 80, 75, 25);

			Text = "About " + product;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(280, 115);
			AcceptButton = btnOK;
			CancelButton = btnOK;
			Controls.AddRange(new Control[] { lblProduct, btnOK });
		}
	}
}
