using System.Windows.Forms;
using SolroTo.Licensing.Client.Contracts;

namespace SolroTo.Licensing.Client.License.Extensions
{
	public static class ActivationResultExtensions
	{
		/// <summary>
		/// Every status except Successful maps to None, so the dialog stays open.
		/// </summary>
		public static DialogResult ToDialogResult(this ActivationStatus status)
		{
			if(status == ActivationStatus.Successful)
			{
				return DialogResult.OK;
			}

			return DialogResult.None;
		}
	}
}
