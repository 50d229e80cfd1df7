namespace Evdavik.Algebra.Formatter {
    /// <summary>
    /// Summary description for Language.
    /// </summary>
    public class Language {
	    /// <summary>
	    /// Private constructor: the type only serves as the tag for language identifiers.
	    /// </summary>
	    private Language() {
	    }
	    public static IDType<Language>  Any = (IDType<Language>)"Any";
    }
}
