/*
 * Rich text box that fits its height to its content and blocks the Ctrl+C and Ctrl+V shortcuts.
 */
using System.Windows.Forms; 
namespace Player{
    
   internal class AutoHeightRichTextBox : RichTextBox
	{
		protected override void OnContentsResized(ContentsResizedEventArgs e)
		{
			// For example, content 120 pixels high gives a client area 125 high.
			base.OnContentsResized(e);
			// We are keeping the width the same but changing the height
			ClientSize = new System.Drawing.Size(ClientSize.Width,
				e.NewRectangle.Height + 5);
		}

		private const Keys CopyKey = Keys.Control | Keys.C;
		private const Keys PasteKey = Keys.Control | Keys.V;

		protected override bool ProcessCmdKey(ref Message msg,
			Keys keyData)
		{
			// Returning true marks the key as handled, so only these exact combinations are
			// blocked before the base box sees them.
			if (keyData.Equals(CopyKey) || keyData.Equals(PasteKey))
			{
				return true;
			}

			return base.ProcessCmdKey(ref msg, keyData);
		}
	}
}
