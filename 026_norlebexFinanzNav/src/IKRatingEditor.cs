using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik.Documents;

namespace norlebex.FinanzNav
{
	/// <summary>
	/// Options page "IKRating": the rating configuration (catalogue RN.Rating: branches,
	/// parameters, PD classes, ...) as XML text; OK/Apply reads it back into the configuration.
	/// </summary>
	public class IKRatingEditor : UserControl
	{
		private readonly IKRating.IKRating m_rating;
		private readonly TextBox m_text = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Font = new System.Drawing.Font("Courier New", 9f) };
		private readonly Label m_error = new Label { Dock = DockStyle.Bottom, ForeColor = System.Drawing.Color.DarkRed, AutoSize = true };

		public IKRatingEditor(IFormOptions form, IKRating.IKRating rating)
		{
			m_rating = rating;
			Controls.Add(m_text);
			Controls.Add(m_error);
			if (rating == null)
			{
				m_text.ReadOnly = true;
				m_error.Text = "Keine Rating-Konfiguration (RN.Rating) geladen.";
				return;
			}
			using (var w = new StringWriter())
			{
				new XmlSerializer(typeof(IKRating.IKRating)).Serialize(w, rating);
				m_text.Text = w.ToString();
			}
			if (form != null) form.ApplyClicked += bOK => { if (bOK) Apply(); };
		}

		/// <summary>Reads the text; on an error the configuration stays as it was and the error is shown.</summary>
		public bool Apply()
		{
			if (m_rating == null) return false;
			try
			{
				IKRating.IKRating neu;
				using (var r = new StringReader(m_text.Text))
					neu = (IKRating.IKRating)new XmlSerializer(typeof(IKRating.IKRating)).Deserialize(r);
				foreach (var f in typeof(IKRating.IKRating).GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic))
					f.SetValue(m_rating, f.GetValue(neu));
				m_error.Text = "";
				return true;
			}
			catch (InvalidOperationException ex)
			{
				m_error.Text = ex.InnerException?.Message ?? ex.Message;
				return false;
			}
		}
	}
}
