using Evdavik.Properties;
using Evdavik.Compiler;
using Evdavik.Algebra;
using Evdavik.Compiler.TypeInferences;
using Evdavik.Algebra.Optimization.Terms;

namespace Evdavik.Algebra.Optimization
{
    /// <summary>
    /// SortConstantsFirst orders by these numeric values, so steadyconstant must stay the largest.
    /// </summary>
    public enum VolatileState {
        undetermined = 0,
        undefined = undetermined,
        unknown = undetermined,
        mercurial = 1,
        changeless = 2,

        steadyconstant = 6,
    }

    public enum order {
        Initial = 0,
        Iterative = 1,
        Final = 2,
        // 042 HoldingCurator: a step whose place among the iterative ones does not matter
        UnimportantForBlockAccess = Iterative
    }
}
