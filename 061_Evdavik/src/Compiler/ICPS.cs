/*
 * Decides whether a property source gets delegate code: it must be non-null, delegate code must be
 * enabled, and it must yield code.
 */
namespace Evdavik.Compiler
{

    public static class ICPS
    {
        public static bool CodeProperty(this ICodedPropertySource cps, CodingParameter cp)
        {
            if (cps == null)
                return false;

            if (!cp.UseDelegateCode)
                return false;


            return !string.IsNullOrEmpty(cps.ToCodeString(cp)) || cps.ToCode(cp) != null;
        }
    }
}
