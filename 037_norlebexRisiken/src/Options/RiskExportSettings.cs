/*
 * Stores risk-export options, which XmlSerializer reads and writes under the RiskExport root, and
 * fetches them from the central settings store under the "riskexport" key. The constructor sets
 * the defaults: no excluded comparisons or risk categories, additional descriptions exported and
 * empty risks kept. InstanceOrDefault falls back to a fresh default object when nothing is stored.
 * The extension methods turn the excluded names into enum values and watch that list for changes.
 */
using teldarel.data;
using Evdavik;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace norlebex.Risiken.Options
{
    [XmlRoot("RiskExport")]
    public class RiskExportSettings
    {
        public RiskExportSettings() 
        {
            NotExportedVergleiche = new string[0];            
            NotExportedRisikoKategorien = new string[0];
            ExportRiskAdditionalDescription = true;
            SkipEmptyRisks = false;
        }
        /// <summary>
        /// Null when Settings() returns null.
        /// </summary>
        public static RiskExportSettings Instance { get => Evdavik.Central.Instance.Settings()?.Get<RiskExportSettings>(DefaultSettingsName); }

        public static readonly SettingsKey<RiskExportSettings> DefaultSettingsName = (SettingsKey<RiskExportSettings>)"riskexport";
        public string[] NotExportedVergleiche { get; set; }
        public string[] NotExportedRisikoKategorien { get; set; }
        public bool ExportRiskAdditionalDescription { get; set; }
        public bool SkipEmptyRisks { get; set; }

        /// <summary>
        /// Not written to or read from XML, and the constructor does not set it, so after loading
        /// it is false until code sets it.
        /// </summary>
        [XmlIgnore]
        public bool ShowUnknownForEmptyIstSoll { get; set; }

        public static RiskExportSettings InstanceOrDefault() { return Instance ?? new RiskExportSettings(); } 
    }

    public static class RiskExportSettingsExtensions
    {
        /// <summary>
        /// Names that are not members of the enum are dropped, so an unknown name next to a valid
        /// one yields a single value.
        /// </summary>
        public static IEnumerable<VersicherungSollIstVergleich> ExcludedComparisons(this RiskExportSettings settings)
        {
            return settings.NotExportedVergleiche.Select(s => 
            {
                return Enum.TryParse(s, out VersicherungSollIstVergleich v) ? (VersicherungSollIstVergleich?)v : null; 
            }).Where(v => v.HasValue).Select(v => v.Value) ;
        }

        /// <summary>
        /// The returned action compares the current list with the last one seen as sets, so
        /// reordering and duplicates do not count: {A,B} followed by {B,A,A} gives no call. On a
        /// real change it stores the new array as the baseline and calls onChanged once.
        /// </summary>
        public static Action AreExcludedComparisonsChanged(this RiskExportSettings settings, Action onChanged)
        {
            var initial = settings.NotExportedVergleiche;
            return () =>
            {
                var a = settings.NotExportedVergleiche;
                var a_i = a.Except(initial).Count();
                var i_a = initial.Except(a).Count();
                if (a_i == 0 && i_a == 0)
                    return;
                initial = a;
                onChanged();
            };
        }
    }
}
