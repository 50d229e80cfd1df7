namespace Evdavik.TimeSeries
{
	/// <summary>
	/// Settings of the risk factor process editor: T is the number of years the processes are
	/// parametrised, shown and simulated for.
	/// </summary>
	public static class FormRFProcess
	{
		public static int T { get; set; } = 10;
	}
}
