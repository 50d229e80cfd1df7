namespace RTFEditor
{
    using Evdavik.GlobalRes;
    using System.Reflection;

    class GeneralStringTable : StringTable
    {
        public GeneralStringTable() : base("Evdavik.BaseCtrl.RTFStrings", Assembly.GetExecutingAssembly())
        { }

        /// <summary>
        /// Every access creates a new table; nothing is cached.
        /// </summary>
        static public GeneralStringTable Load { get { return new GeneralStringTable(); } }
    }
}
