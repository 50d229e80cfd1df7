namespace teldarel.uprofil.data
{
   /// <summary>
   /// One sensitivity row: the relative change of a figure, one value per stimulus label.
   /// </summary>
   public class Sensitivity
   {
      public Sensitivity(string label, double[] values)
      {
         Label = label;
         Values = values;
      }

      public string Label { get; }
      public double[] Values { get; }
   }
}
