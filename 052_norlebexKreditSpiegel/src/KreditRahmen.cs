using teldarel.data;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Basics;
using Evdavik.Destiny;
// using Evdavik.FoundationCtrl;
using Evdavik.Properties;

// (the keys are KS.*) using KS;

namespace norlebex.KreditSpiegel {
	public class KreditMaxLimitComputation : IComputedMember<double> {
		FastWrap<KreditrahmenParameter> dp;
		/*##################################################################################################*/ 
		public void SetDocument(IDocument doc) {
			dp = KS.KreditrahmenParameter.Wrap(doc);
		}
		/*##################################################################################################*/
		double IComputedMember<double>.Compute() {
			return dp.Content.MaxLimi;
		}
	}
	/*#####################################################################################################*
	 #####################################################################################################*/
	public class DispoMaxLimitComputation : IComputedMember<double> {
		FastWrap<DispoParameter> dp;
		/*##################################################################################################*/ 
		public void SetDocument(IDocument doc) {
			dp = KS.DispoParameter.Wrap(doc);
		}
		/*##################################################################################################*/
		double IComputedMember<double>.Compute() {
			return dp.Content.MaxLimi;
		}
	}
}
