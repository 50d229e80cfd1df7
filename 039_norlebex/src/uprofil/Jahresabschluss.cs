/*
 * Declares the link a child object keeps to its Jahresabschluss and that object's ID, and a
 * delegate that takes a Jahresabschluss and a document and returns a Jahresabschluss.
 */
using Evdavik.Documents;
using teldarel.data;

namespace norlebex.uprofil
{
    //------------------------------------------------------------
    // Jahresabschluss
    //------------------------------------------------------------

    public interface IJahresabschlussChild
    {
        Jahresabschluss Jahresabschluss { get; set; }
        string JAID { get; set; }
    }

    //------------------------------------------------------------
    //------------------------------------------------------------

    public delegate Jahresabschluss ModifyJA(Jahresabschluss j, IDocument doc);
}
