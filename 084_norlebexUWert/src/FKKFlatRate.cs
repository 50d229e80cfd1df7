/*
 * Declares the option enums and the contracts for equity cost (IEKK), debt cost (IFKK), the
 * combined WACC inputs (IWACCParameter) and discounting (IDiskont). Many enum members are aliases
 * that share one value, so several spellings pick the same option. All behaviour lives in
 * implementations.
 */
using System.Diagnostics.CodeAnalysis;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.App;
// using Evdavik.Base;
// using Evdavik.Kernel.Documents;
// using Evdavik.SimBody;

namespace norlebex.UWert
{
    public enum UWMethod { Risikozuschlag, SAQ, Exitpreis }
    public enum UWertAlternative { OhneMassnahmen, MitMassnahmen }
    /// <summary>
    /// Aliases hold their target's value, so marktbasiert == marktorientiert; when a value has
    /// several names, Enum.ToString does not specify which one it returns.
    /// </summary>
    public enum WACCTyp { marktorientiert, marktbasiert = marktorientiert, zumarktwerten = marktorientiert, bilanzsumme, zubuchwerten = bilanzsumme, risikoadjustiert, risikoadjust = risikoadjustiert, zielkapitalstruktur, zielkapstruk = zielkapitalstruktur }
    public enum RRXType { WACC, PD, SigmaEBIT }
    public enum RRYType { ROCE, implizenteRendite }
    /// <summary>
    /// none and F are both 0, the default of an unset field.
    /// </summary>
    public enum RisikomassTyp { none, F = none, var, cvar, dvar, dcvar, stdabw }
    public enum PDAnpassen { none, ohne = none, finanzrating, Finanzrating = finanzrating, fr = finanzrating, finanzratingmw, FinanzratingMittelwert = finanzratingmw, frmw = finanzratingmw, abortcondition, Clausula = abortcondition, ausfall = abortcondition }
    public enum FKZinsTyp { manuell, None = manuell, Zinsen, Fremdkapitalzins = Zinsen, Kosten, Fremdkapitalkosten = Kosten,
        /* 077: cost of debt from default and recovery instead of the interest rate */ varianteOhneZins = Kosten }
    public enum Verkaufstyp { None, VollVerkauf = None, Fiktiv, HalberVerkauf = Fiktiv, Real, isStockDividend = Real }

    public interface IEKKParameter
    {
        double eigenkapitalquote { get; }
    }

    public interface IFKKParameter
    {
        double fremdkapitalzins { get; }
    }

    /// <summary>
    /// One object meeting this interface can be passed to both IEKK and IFKK, since it carries both
    /// of their parameters.
    /// </summary>
    public interface IWACCParameter : IEKKParameter, IFKKParameter
    {
        double CE { get; }
        double ebit { get; }
        double eigenkapital { get; }
        double mehrjahresrisikomenge { get; }
        double fremdkapital { get; }
        double nettobankverbindlichkeiten { get; }
        double pensionsrueckstellungen { get; }
        double VerzinslicheVerbindlichkeiten { get; }
        int year { get; }
    }

    public interface IEKK
    {
        double Eigenkapitalkosten(IEKKParameter param);
        EKKParameterRequested ParameterRequested();
    }

    public interface IFKK
    {
        double Fremdkapitalkosten(IFKKParameter param);
        /// <summary>
        /// Uses the same return type as IEKK, so both cost kinds report their needs the same way.
        /// </summary>
        EKKParameterRequested ParameterRequested();
    }

    public interface IDiskont
    {
        double Diskont(double zahlung);
        /// <summary>
        /// Takes the year explicitly, while Diskont and CurrentDiskontFaktor take none.
        /// </summary>
        double EinzelDiskontFaktor(double zahlung, int year);
        double CurrentDiskontFaktor(double zahlung);
        void Reset();
        void StepTo(int year);
    }
}
