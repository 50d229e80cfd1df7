' A form control that takes an impairment model, a before-tax and an after-tax value and a
' balance-sheet equity figure, and shows the derived impairment figures and a result text. Every
' setter except Jahr ends by calling UpdateResult. UpdateResult reads Data, which copies the input
' boxes into the model, and then formats each figure. Edits to the input boxes and the tax option
' also trigger UpdateResult, but only once a model has been assigned. The NachSteuer option
' decides which of the two stored values every figure uses.
Option Strict Off
Option Explicit On 

Imports System
Public Class FormImpairment
       Inherits Evdavik.BaseCtrl.BaseControl
	
	''' <summary>
	''' Both values are kept so that switching the tax option changes the result without new input.
	''' </summary>
	Protected m_uwertVSTR As Double
	Protected m_uwertNSTR As Double
	Protected m_bek As Double
	Protected m_jahr As String
       ''' <summary>
       ''' Stays Nothing while the Data setter fills the boxes, and the change handler checks for
       ''' that before recomputing.
       ''' </summary>
       Protected m_impairment As Impairment
       Public currency As teldarel.common.currency
	
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	
	Public WriteOnly Property UWertVSTR() As Double
		Set(ByVal Value As Double)
			m_uwertVSTR = Value
			UpdateResult()
		End Set
	End Property
	
	Public WriteOnly Property UWertNSTr() As Double
		Set(ByVal Value As Double)
			m_uwertNSTR = Value
			UpdateResult()
		End Set
	End Property
	
	''' <summary>
	''' The choice is made on every read, so the figures always follow the option as currently
	''' checked.
	''' </summary>
	Public ReadOnly Property UWert() As Double
		Get
			If NachSteuer.Checked Then
				UWert = m_uwertNSTR
			Else
				UWert = m_uwertVSTR
			End If
		End Get
	End Property
	
	Public Property BilEigenkapital() As Double
		Get
               BilEigenkapital = m_bek
		End Get
		Set(ByVal Value As Double)
               m_bek = Value
               ' Without a currency the value is shown with at most two decimals, e.g. 1234.567
               ' becomes "1234.57" and 1234.5 becomes "1234.5".
               If currency Is Nothing Then
                   ek.Text = String.Format("{0:0.##}", Value)
               Else
                   ek.Text = currency.format(Value)
               End If
               ' ek1 is a second label that always mirrors ek.
               ek1.Text = ek.Text
			UpdateResult()
		End Set
	End Property
	
	Public Property Jahr() As String
		Get
               Jahr = m_jahr
		End Get
		Set(ByVal Value As String)
               m_jahr = Value
		End Set
       End Property
       Public Property Data() As Impairment
           Get
               ' The stored object itself is returned, so the values written into it are also seen
               ' through any reference the caller already holds.
               If Validate() Then
                   vk.GetPercentValue(m_impairment.verkehrskorrektur)
                   ba.GetPercentValue(m_impairment.abschlag)
                   np.GetDoubleValue(m_impairment.nettopreis)
                   bwa.GetDoubleValue(m_impairment.bilanzwertansatz)
                   immVM.GetDoubleValue(m_impairment.immVM)
                   m_impairment.nachsteuer = NachSteuer.Checked
               End If
               Return m_impairment
           End Get
           Set(ByVal value As Impairment)

               ' Assigned only after the boxes are filled: a recompute between the Set calls below
               ' would read the boxes not yet filled back into the model (NaN).
               m_impairment = Nothing
               ' In the demo version these three inputs are locked before they are filled.
               If isdemoversion Then
                   vk.Enabled = False
                   np.Enabled = False
                   bwa.Enabled = False
               End If
               vk.SetPercentValue(value.verkehrskorrektur)
               np.SetDoubleValue(value.nettopreis)
               bwa.SetDoubleValue(value.bilanzwertansatz)
               ba.SetPercentValue(value.abschlag)
               immVM.SetDoubleValue(value.immVM)
               NachSteuer.Checked = value.nachsteuer
               ' Both option buttons are set so that neither keeps a state from the previous
               ' model.
               VorSteuer.Checked = Not value.nachsteuer
               m_impairment = value
               UpdateResult()
           End Set
       End Property
	Public Sub UpdateResult()
           ' Reading Data runs Validate and passes each input box's field to it, so the figures
           ' below use the values on screen. If validation fails, the fields are returned as last
           ' set.
           ' Without a currency (as BilEigenkapital allows) the figures are shown without a unit.
           Dim currency As teldarel.common.currency = If(Me.currency, teldarel.common.currency.unitless)
           ' Data is read once, so every figure below comes from the same set of inputs.
           Dim impairmentData As Impairment = Data
           uw.Text = currency.format(UWert)
           bwa1.Text = currency.format(impairmentData.bilanzwertansatz)
           oekEK.Text = currency.format(impairmentData.OekonomischesEK(BilEigenkapital))
           NW.Text = currency.format(impairmentData.Nutzungswert(UWert))
           Fairvalue.Text = currency.format(impairmentData.FairValue(BilEigenkapital))
           Impairment.Text = currency.format(impairmentData.Impairment(BilEigenkapital, UWert))
           RestGW.Text = currency.format(impairmentData.RestGoodwill(BilEigenkapital, UWert))
           eB.Text = currency.format(impairmentData.ErzielbarerBetrag(BilEigenkapital, UWert))
           ' The duplicate labels eb1, gw1, Impairment1 and DGNGImpairment1 repeat text that is
           ' already formatted rather than formatting again.
           eb1.Text = eB.Text
           gw.Text = currency.format(impairmentData.Goodwill(BilEigenkapital))
           gw1.Text = gw.Text
           ImpairmentGoodwill.Text = currency.format(impairmentData.ImpairmentGoodwill(BilEigenkapital, UWert))
           Impairment1.Text = ImpairmentGoodwill.Text
           DGNGImpairment.Text = currency.format(impairmentData.DGNGImpairment(BilEigenkapital, UWert))
           DGNGImpairment1.Text = DGNGImpairment.Text
           immVM1.Text = currency.format(impairmentData.immVM)
           RestImmVM.Text = currency.format(impairmentData.RestImmVM(BilEigenkapital, UWert))
           ' The result text gets the same currency fallback and the year that was set through
           ' Jahr.
           Result.Text = impairmentData.Comment(BilEigenkapital, UWert, currency, m_jahr)
	End Sub
	
       Private Sub gw_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ba.TextChanged, np.TextChanged, bwa.TextChanged, VorSteuer.CheckedChanged, NachSteuer.CheckedChanged, vk.TextChanged, immVM.TextChanged
           ' Skips change events raised while the Data setter is still filling the boxes.
           If m_impairment Is Nothing Then Exit Sub
           UpdateResult()
       End Sub
End Class
