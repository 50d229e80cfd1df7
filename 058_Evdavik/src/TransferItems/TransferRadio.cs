namespace Evdavik.TransferItems
{
	/// <summary>Moves a value between a radio button group and a data member; a pick is written when it is made.</summary>
	public class TransferRadio<T> : TransferItem
	{
		readonly Evdavik.BaseCtrl.RadioCollection<T> radios;
		public TransferRadio(System.Windows.Forms.Control formitem, Evdavik.BaseCtrl.RadioCollection<T> radios, object container, string dataitem) : base(formitem, container, dataitem) { this.radios = radios; radios.clicked += FormToData; }
		public override void DataToForm() => radios.check = (T)data;
		public override void FormToData() { if (!m_readonly && !Disabled && !Equals(data, radios.check)) data = radios.check; }
	}
}
