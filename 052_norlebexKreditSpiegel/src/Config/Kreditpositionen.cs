/*
 * Wraps four KreditPositionen calculations as external functions that the Evdavik property engine
 * can evaluate against a PropertyProvider. The abstract base holds the shared plumbing: it reports
 * no dependencies, is never constant, has no initialization step, and clones by creating a new
 * instance of the runtime type. Each subclass only overrides ExternalFunction to pass the provider
 * to one static KreditPositionen method.
 */
using norlebex.uprofil;
// using norlebex.uprofil.data;
using Evdavik;
// using Evdavik.Instruments;
using Evdavik.Properties;
using System;

namespace norlebex.KreditSpiegel.Config
{
    public abstract class KreditpositionenFunction : InitializedExternalFunction, Evdavik.Properties.IComplexPropertyCreator
    {
        public bool IsIndependent => false;

        public InitializedExternalFunction Clone()
        {
            // Activator creates the concrete subclass, not the base type, so each subclass needs a
            // public parameterless constructor; nothing is copied, which works because these
            // classes hold no state.
            return (InitializedExternalFunction)Activator.CreateInstance(GetType());
        }

        public Evdavik.Properties.IComplexPropertySource CreateProperty(object custom)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The result is computed fresh from the given provider on each call, which matches IsConst
        /// reporting never-constant.
        /// </summary>
        public abstract double ExternalFunction(PropertyProvider obj);


        public Evdavik.Algebra.Dependency[] DependsFrom()
        {
            return Array.Empty<Evdavik.Algebra.Dependency>();
        }

        public void Initialize(ProviderTemplate t)
        {
        }

        public PropertyValueTemplate.ConstResult IsConst()
        {
            return PropertyValueTemplate.ConstResult.IsNeverConst;
        }
    }

    public class FNLangfristigeBankverbindlichkeiten : KreditpositionenFunction
    {
        public override double ExternalFunction(PropertyProvider obj)
        {
            return KreditPositionen.LangfristigeBankverbindlichkeiten(obj);
        }
    }

    public class FNKurzfristigeBankverbindlichkeiten : KreditpositionenFunction
    {
        public override double ExternalFunction(PropertyProvider obj)
        {
            return KreditPositionen.KurzfristigeBankverbindlichkeiten(obj);
        }
    }

    public class FNverbindlichkeitenBankenHaftung : KreditpositionenFunction
    {
        public override double ExternalFunction(PropertyProvider obj)
        {
            return KreditPositionen.HaftungsBankverbindlichkeiten(obj);
        }
    }

    public class FNvZinsaufwendungenNonDispo : KreditpositionenFunction
    {
        public override double ExternalFunction(PropertyProvider obj)
        {
            return KreditPositionen.ZinsaufwendungenNonDispo(obj);
        }
    }
}
