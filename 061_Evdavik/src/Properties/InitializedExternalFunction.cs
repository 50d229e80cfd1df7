using Evdavik.Compiler;
using Evdavik.Algebra;

namespace Evdavik.Properties {
    public interface InitializedExternalFunction  : IComplexPropertyCreator{
        /// <summary>
        /// Returns a separate instance, so a copy can be initialized for another template.
        /// </summary>
        InitializedExternalFunction Clone();

        /// <summary>
        /// Determines whether the value of the function remains constant during an episode. 
        /// </summary>
        PropertyValueTemplate.ConstResult IsConst();

        /// <summary>
        /// During template construction, the template is set as parameter and allow to create
        /// other needed templates, like proxy for sub initialisation etc...
        /// </summary>
        void Initialize(ProviderTemplate t);

        double ExternalFunction(PropertyProvider obj);

        /// <summary>
        /// Lists what the function's value depends on.
        /// </summary>
        Dependency[] DependsFrom();
    }
}
