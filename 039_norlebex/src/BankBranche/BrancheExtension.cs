/*
 * Registers the industry rating as a document extension and keeps one shared question catalog for
 * it. The catalog is looked up once, checked and cached in a static field, and every rating loaded
 * later is brought in line with it.
 */
using System;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;
using Evdavik.Elements.Table;
using Evdavik.Render;
using norlebex.EP;
using teldarel.data;


namespace norlebex.BankBranche
{
  /// <summary>
  /// Erweiterung für Branchenrating
  /// </summary>
  [ExtensionAttribute("Branche", "Branchenrating"), ConfigFileAttribute( "TELDAREL.Branchenfragen", "Branchenfragen-Katalog", typeof( Branchenfragenkatalog ) )]
  public class BrancheExtension : Extension
  {
      /// <summary>
      /// Stays null until the first read of branchenfragenkatalog, and after that is shared by
      /// every caller.
      /// </summary>
      private static Branchenfragenkatalog _bfkatalog;

      public static Branchenfragenkatalog branchenfragenkatalog
      {
          get
          {
              if (_bfkatalog == null)
              {
                  // A missing catalog throws NotSupportedException before anything is assigned, so
                  // the field stays null and the next read tries the lookup again.
                  _bfkatalog = Central.Instance.Catalog().Get<Branchenfragenkatalog>("TELDAREL.Branchenfragen") ?? throw new NotSupportedException("Branchenfragenkatalog nicht eingebunden");
                  // Runs once, on the first successful load, before the catalog is handed out.
                  _bfkatalog.CheckGewichte();
              }
              return _bfkatalog;
          }
      }

    public BrancheExtension()
    {
      AddSpecification(UP.Branche.DefaultSpecification("branchenrating", new DefaultOverwriteMerger(UP.Branche, "Branchenrating", EPExtension.UProfilMergerGroup.MergeID)));
      m_DisplayName = "TELDAREL Branchenrating";
    }

    /// <summary>
    /// Updates each loaded rating against the current catalog. The data object must be a rating or
    /// the cast throws.
    /// </summary>
    public override void AfterLoadObject(IDocumentMember de)
    {
      ((rating)de.DataObject).update(branchenfragenkatalog);
    }

  }
}
