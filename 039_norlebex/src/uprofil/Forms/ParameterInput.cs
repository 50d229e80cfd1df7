/*
 * Sets up an input form for parameters: the base class gets the global parameter template, the
 * title "Parameter" and the section names that are configured for the "Parameter" input.
 */
using static teldarel.data.JAConfig;
using teldarel.MJPlanung;
using Evdavik;
using Evdavik.Controls;
using static Evdavik.Services._AggrServicesExtension;
using static Evdavik.Services._CentralServices;
using static Evdavik.Services._GlobalTemplates;
using System.Linq;

namespace norlebex.uprofil.Forms
{
    public class ParameterInput:IstInput
    {
        /// <summary>
        /// The section names keep their configured order and come from the catalog's configuration,
        /// cast to JAConfigN.
        /// </summary>
        public ParameterInput()
            :base((Evdavik.Properties.PropertyTemplate)Central.Instance.GlobalTemplates().parametertemplate,"Parameter",((JAConfigN)Central.Instance.Catalog().JAConfig()).Input["Parameter"].InputSections.Select(x=>x.name).ToArray())
        {
        }
    }
}
