/*
 * Text box that, after each text change, sets its client height to the measured text height plus 2
 * pixels and keeps its width.
 */
using System;
using System.Windows.Forms; 
namespace Player{
	internal class AutoHeightTextBox : TextBox
	{
		private void AutoSizeTextBox(TextBox txt)
		{
			// calculate the height required to show the text
			var textSize = TextRenderer.MeasureText(txt.Text, txt.Font);
			txt.ClientSize = new System.Drawing.Size(txt.ClientSize.Width, textSize.Height + 2);
		}
		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			AutoSizeTextBox(this);
		}
	}
}
