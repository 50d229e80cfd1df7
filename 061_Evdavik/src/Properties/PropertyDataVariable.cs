namespace Evdavik.Properties
{
    using System.Diagnostics;
    using Properties.Manipulation;
    /// <summary>
    /// Eine Variable für Data-Portionen, also Argumente-Werte die zusätzlich noch Datenweise verwaltet werden müssen
    /// </summary>
    [DebuggerDisplay("DataVariable {VariableName} {VariableType} {VariableRank}")]
    public class PropertyDataVariable : PropertyVariable
    {
        /// <summary>
        /// Zugriffsstruktur auf Storageobjekte
        /// </summary>
        protected readonly IStorableProperty m_store;

        /// <summary>
        /// Implementiert einen PropertyVariablenwert, plus der Möglichkeit das ein vom PropertyTemplate abweichender Wert im Vorfeld gewählt wird.
        /// </summary>
        /// <param name="var">Implementierter PropertyVariablenwert</param>
        /// <param name="template">abweichendes Template</param>
        public PropertyDataVariable(PropertyDataTemplate var, IReadonlyTemplate template)
            : base(var, template)
        {
            // The variable's data lives in a provider storage slot addressed by this template's
            // StorageIndex, not in the variable itself.
            m_store = var;
        }
        /// <summary>
        /// Implementiert einen VariablenWert. Er wird auch über andere ITemplateVariable die diesen implementieren wiedergegeben.
        /// </summary>
        /// <param name="var">Variable oder Property</param>
        public PropertyDataVariable(PropertyDataTemplate var)
 : base(var, null)
        {
            m_store = var;
        }


        public override object this[object custom]
        {
            // The custom argument must implement IProviderReference; any other object causes an
            // InvalidCastException.
            get { return ((IProviderReference)custom).Provider.Storage[m_store.StorageIndex]; }
            set { ((IProviderReference)custom).Provider.Storage[m_store.StorageIndex] = value; }

        }
    }
}
