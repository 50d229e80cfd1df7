/*
 * Holds a shared helper that recomputes NRG and NRGCUR in a snapshot for a given exchange rate,
 * and a style class exposing eight double parameters stored in the style base by key.
 */
using Evdavik.Inventory;
using Evdavik;
using Evdavik.Properties;
using Evdavik.TimeSeries;

namespace norlebex.Assets
{
	public static class NRGAssetEvent
	{
    	public static void UpdateNRG(SnapShot ss, double kurs)
    	{
          // Example: Marktwert 100, kurs 0.8, CURPreis 72: 80 > 72, so NRG = 100 - 72/0.8 = 10;
          // otherwise NRG is 0.
          if (ss["Marktwert"]*kurs > ss["CURPreis"])
              ss["NRG"] = ss["Marktwert"] - ss["CURPreis"]/kurs;
          else
              ss["NRG"] = 0.0;

          // Only a rate below CURKurs yields NRGCUR. Example: CURPreis 72, kurs 0.8, CURKurs 0.9
          // gives 72*(1.25 - 1.1111) = 10.
          if (kurs < ss["CURKurs"])
              ss["NRGCUR"] = ss["CURPreis"]*(1.0/kurs - 1.0/ss["CURKurs"]);
          else
              ss["NRGCUR"] = 0.0;
    	}
	}
	
	public class VermoegensParam : Evdavik.Styles.StyleClass 
	{
		[Evdavik.Styles.Style]
		public double Alpha0
		{
			// Each property reads and writes the base indexer through a new Style whose key equals
			// the property's name.
			get { return (double)(base[new Evdavik.Styles.Style { key = "Alpha0", }]); }
			set { base[new Evdavik.Styles.Style { key = "Alpha0", }] = value; }
		}
		[Evdavik.Styles.Style]
		public double Alpha1
		{
			get { return (double)(base[new Evdavik.Styles.Style { key = "Alpha1", }]); }
			set { base[new Evdavik.Styles.Style { key = "Alpha1", }] = value; }
		}
		[Evdavik.Styles.Style]
		public double Alpha2
		{
			get { return (double)(base[new Evdavik.Styles.Style { key = "Alpha2", }]); }
			set { base[new Evdavik.Styles.Style { key = "Alpha2", }] = value; }
		}
		[Evdavik.Styles.Style]
		public double Alpha3
		{
			get { return (double)(base[new Evdavik.Styles.Style { key = "Alpha3", }]); }
			set { base[new Evdavik.Styles.Style { key = "Alpha3", }] = value; }
		}
		[Evdavik.Styles.Style]
		public double Alpha4
		{
			get { return (double)(base[new Evdavik.Styles.Style { key = "Alpha4", }]); }
			set { base[new Evdavik.Styles.Style { key = "Alpha4", }] = value; }
		}
		[Evdavik.Styles.Style]
		public double Alpha5
		{
			get { return (double)(base[new Evdavik.Styles.Style { key = "Alpha5", }]); }
			set { base[new Evdavik.Styles.Style { key = "Alpha5", }] = value; }
		}
		[Evdavik.Styles.Style]
		public double Tau
		{
			get { return (double)(base[new Evdavik.Styles.Style { key = "Tau", }]); }
			set { base[new Evdavik.Styles.Style { key = "Tau", }] = value; }
		}
		[Evdavik.Styles.Style]
		public double Lambda
		{
			get { return (double)(base[new Evdavik.Styles.Style { key = "Lambda", }]); }
			set { base[new Evdavik.Styles.Style { key = "Lambda", }] = value; }
		}
	}
}
