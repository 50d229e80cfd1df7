using System.Windows.Forms;

namespace Evdavik.Controls
{
	/// <summary>A read-only text field showing formatted (RTF) or plain text, e.g. the explanation on top of a form.</summary>
	public class TextLabel : RichTextBox
	{
		public TextLabel()
		{
			ReadOnly = true;
			BorderStyle = BorderStyle.None;
		}

		/// <summary>RTF text ("{\rtf...") is shown formatted, any other text as it is.</summary>
		public string FormatedText
		{
			get => Rtf;
			set
			{
				if (value != null && value.TrimStart().StartsWith(@"{\rtf")) Rtf = value;
				else Text = value ?? string.Empty;
			}
		}
	}
}
