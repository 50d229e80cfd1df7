/*
 * Report document over one or more years held in a JTree, together with the currency, size and
 * branch index given at construction. jahre orders the tree entries by index and exposes their
 * Year values. AbstandLetzteZweiJahre measures the distance between the last two of those years.
 * CompareTo maps a year to the Year of its comparison entry in the tree.
 */
using System.Linq;


namespace norlebex.uprofil
{
  public class JJdoc : JDoc
  {
    protected JTree m_tree;
    protected Evdavik.Formatting.INumberConvertible<double> m_currency;
    protected int m_groesse;
    protected int m_branche;

    public double AbstandLetzteZweiJahre
    {
      get
      {
        var pa = jahre;
        var k = pa.Length;
        // With three years this compares pa[1] and pa[2]; fewer than two years give 0. Both
        // entries must be Jahresabschluss, or the casts throw.
        if (k > 1)
          return teldarel.data.Jahresabschluesse.jahresabstand((teldarel.data.Jahresabschluss)pa[k - 2], (teldarel.data.Jahresabschluss)pa[k - 1]);
        else
          return 0;
      }
    }

    public int branche
    {
      get { return m_branche; }
    }

    public Evdavik.Formatting.INumberConvertible<double> currency
    {
      get { return m_currency; }
    }

    public int groesse
    {
      get { return m_groesse; }
    }

    public Evdavik.Properties.PropertyProvider[] jahre
    {
      get { return m_tree.All().OrderBy(x => x.index).Select(x => x.Year).ToArray(); }
    }

    public JJdoc(Evdavik.Formatting.INumberConvertible<double> currency, JTree tree, int groesse, int branche)
    {
      m_currency = currency;
      m_tree = tree;
      m_groesse = groesse;
      m_branche = branche;
    }

    /// <summary>
    /// Wraps a single year in a one-entry JTree.
    /// </summary>
    public JJdoc(Evdavik.Formatting.INumberConvertible<double> currency, Evdavik.Properties.PropertyProvider j, int groesse, int branche)
      : this(currency, new JTree(j), groesse, branche)
    {
    }

    public Evdavik.Properties.PropertyProvider CompareTo(Evdavik.Properties.PropertyProvider year)
    {
      // Returns null when the year is not in the tree or its entry has no comparison entry.
      return m_tree.All().FirstOrDefault(x => x.Year == year)?.CompareTo?
        .Year;
    }
  }
}
