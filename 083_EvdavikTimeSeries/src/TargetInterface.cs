/*
 * Records which variable a process writes and which one it reads; the constructor takes the output
 * name first, then the input name.
 */
namespace Evdavik.TimeSeries
{
	using System.Diagnostics;
	

	[DebuggerDisplay("TargetInterface {OutputVariable}:=f({InputVariable})")]
	public class TargetInterface
	{
		public string InputVariable { get; }
		public string OutputVariable { get; }

		public TargetInterface(string outputvariable, string inputvariable)
		{
			InputVariable = inputvariable;
			OutputVariable = outputvariable;
		}
	}
}
