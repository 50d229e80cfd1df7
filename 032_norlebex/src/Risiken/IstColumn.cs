/*
 * Supplies a table column headed "Aktuell" whose header cell gets a black right border; content
 * cells hold the given text with no frame set.
 */
namespace norlebex.Risiken
{
	using System.Drawing;

	/// <summary>
	/// Summary description for IstColumn.
	/// </summary>
	public class IstColumn : ZColumn
	{
		public override Evdavik.Elements.Table.TableCell Title()
		{
			Evdavik.Elements.Table.TableCell result = new Evdavik.Elements.Table.TableCell("Aktuell", false);
			result.RightFrame = Pens.Black;
			return result;
		}

		public override Evdavik.Elements.Table.TableCell Content(string value) => new Evdavik.Elements.Table.TableCell(value, false);

	}
}
