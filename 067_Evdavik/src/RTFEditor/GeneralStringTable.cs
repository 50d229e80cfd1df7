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

        /// <summary>
        /// A toolbar image of the base controls' resources by name, or null when there is none.
        /// </summary>
        public System.Drawing.Image LoadIcon(string name)
        {
            return Evdavik.BaseCtrl.Properties.Resources.ResourceManager.GetObject(name) as System.Drawing.Image;
        }
    }
}
