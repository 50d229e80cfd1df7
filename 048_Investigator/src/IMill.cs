/*
 * Declares the mill contracts: a named mill fills a Workflow from Supplys. The extended forms add
 * Initialize over an IScheme with Run over Supplys, or Run over an untyped object. IMath renders a
 * formula string for a DescriptionType.
 */
namespace Investigator
{
    public interface IInitializedMill : IMill
    {
        void Initialize(IScheme s);  
        void Run(Supplys s);
    }

    public interface IMill
    {
        string Name { get; set; }

        /// <summary>
        /// Implementierung des Funktionsprozesses mit Requirements 
        /// sowie eventuell Ausgabe im Requirements-Kasten.
        /// </summary>
        void GetWorkflow(Workflow w, Supplys supply);
    }

    public interface IDynamicMill : IMill
    {
        void Run(object supplies);
    }



    public interface IMath
    {
        string Formula(DescriptionType type, NamedMathParameters param, Supplys supply);
    }


}
