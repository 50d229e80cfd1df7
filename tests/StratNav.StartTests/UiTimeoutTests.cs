using System;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>A UI call that times out on a modal form nobody closes names the form (title, texts) and closes it, so the next calls run.</summary>
		[Fact]
		public void UiTimeout_NamesAndClosesTheOpenDialog() => F.Run(typeof(StratNavCommandTests), nameof(UiTimeout_));
		static void UiTimeout_()
		{
			P.Answer(f => true); // takes the options dialog and leaves it open
			var ex = Assert.Throws<TimeoutException>(() => P.Command("EditOptions", 5));
			Assert.Contains("Einstellungen", ex.Message);
			Assert.Contains("Dateien", ex.Message);
			Assert.Equal(1, P.Ui(() => Application.OpenForms.Count));
		}
	}
}
