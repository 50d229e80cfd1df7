/*
 * Holds one editable elasticity setting: a Risikofaktor name, a style, a numeric parameter, a
 * Bezugsgroesse and a disabled flag. Each setter raises PropertyChanged only when the value really
 * changes. CloneToSim1 and CloneToSim2 turn an enabled setting into simulation objects and throw
 * for disabled ones.
 */
namespace norlebex.Jitter;

using System;
using System.ComponentModel;
using System.Diagnostics;
using Evdavik.Documents;
using Evdavik.Fluctuation;

[DebuggerDisplay("RFElast {m_risikofaktor} {m_elaststyle} {m_param} Disabled={Disabled}")]
public class RFElast : INotifyPropertyChanged {
	private string m_risikofaktor;
	private RFElastStyle m_elaststyle;
	private double m_param;
	private bool m_disabled;
	private string m_bezugsgroesse;

	public event PropertyChangedEventHandler PropertyChanged;

	public RFElast() => m_elaststyle = 0;

	/// <summary>
	/// MemberwiseClone is shallow, so the copy also keeps the PropertyChanged delegate and its
	/// current subscribers.
	/// </summary>
	public RFElast Clone() => (RFElast)MemberwiseClone();

	/// <summary>
	/// Throws InvalidOperationException when Disabled is true, so callers must skip disabled
	/// entries before converting.
	/// </summary>
	public RFSimElast1 CloneToSim1() { if (m_disabled) throw new InvalidOperationException(); return new(m_risikofaktor, m_elaststyle, m_param); }

	/// <summary>
	/// The per-period array is handed over as given; no copy is made here.
	/// </summary>
	public RFSimElast2 CloneToSim2(double[] planannahmePerPeriod) { if (m_disabled) throw new InvalidOperationException(); return new(m_risikofaktor, m_elaststyle, m_param, planannahmePerPeriod); }

	public override string ToString() => $"Elast {m_risikofaktor} {m_elaststyle} on {m_param}";

	protected void OnPropertyChanged(string key) => PropertyChanged?.Invoke(this, new(key));

	/// <summary>
	/// The comparison before assigning means setting an equal string, compared by value, raises no
	/// event.
	/// </summary>
	public string Risikofaktor { get => m_risikofaktor; set { if (m_risikofaktor != value) { m_risikofaktor = value; OnPropertyChanged(nameof(Risikofaktor)); } } }

	public double Param { get => m_param; set { if (m_param != value) { m_param = value; OnPropertyChanged(nameof(Param)); } } }

	public RFElastStyle ElastStyle { get => m_elaststyle; set { if (m_elaststyle != value) { m_elaststyle = value; OnPropertyChanged(nameof(ElastStyle)); } } }

	public bool Disabled { get => m_disabled; set { if (m_disabled != value) { m_disabled = value; OnPropertyChanged(nameof(Disabled)); } } }

	public string Bezugsgroesse { get => m_bezugsgroesse; set { if (m_bezugsgroesse != value) { m_bezugsgroesse = value; OnPropertyChanged(nameof(Bezugsgroesse)); } } }

}
