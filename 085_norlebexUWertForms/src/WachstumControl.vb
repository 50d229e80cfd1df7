' A Windows Forms user control for editing growth-rate behaviour: a risk checkbox, three numeric
' boxes (sigma, rho1, rho2) and a pair of radio buttons read as one Boolean. Public properties
' read and write these inputs directly. The checkbox controls whether the numeric inputs can be
' edited. Every edit raises the single ValueChanged event with a string key, so a host needs only
' one subscription. OnCultureChanged sets all captions from the central translator.
Imports Evdavik.BaseCtrl
Imports Evdavik.Services

Public Class WachstumControl
    Implements Evdavik.ICultureChanged
    ''' <summary>
    ''' Maps each radio button to a Boolean value, so Fallend can read and write the choice as True
    ''' or False.
    ''' </summary>
    Public interpoliert As RadioCollection(Of Boolean)
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.BoxSigma.NumberFormat = teldarel.common.currency.percentoneoptionaldigit
        Evdavik.Basics.ResourceCulture.Handle(Me)
        Me.interpoliert = New RadioCollection(Of Boolean)
        ' The pairing here defines Fallend: selecting interpoliert1 yields False and selecting
        ' interpoliert2 yields True.
        Me.interpoliert.add(Me.interpoliert1, False)
        Me.interpoliert.add(Me.interpoliert2, True)

    End Sub

    Private Sub risikobehaftet_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Boxrisikobehaftet.CheckedChanged
        ' The sigma and rho labels and boxes follow the checkbox, so they can be edited only while
        ' risikobehaftet is checked.
        Me.LSigma.Enabled = Me.Boxrisikobehaftet.Checked
        Me.LRho1.Enabled = Me.Boxrisikobehaftet.Checked
        Me.LRho2.Enabled = Me.Boxrisikobehaftet.Checked
        Me.BoxSigma.Enabled = Me.Boxrisikobehaftet.Checked
        Me.BoxRho1.Enabled = Me.Boxrisikobehaftet.Checked
        Me.BoxRho2.Enabled = Me.Boxrisikobehaftet.Checked
        RaiseEvent ValueChanged("risikobehaftet")
    End Sub
    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        Dim loc As Evdavik.ILocalizeString = Evdavik.Central.Instance.Translator
        With loc
            Me.GroupBox1.Text = .ApplyOn("VC.VerhaltenWachstumsrateUmsatz&MaterialPhaseEins")
            Me.LRho2.Text = .ApplyOn("VC.MeanReversion")
            Me.LRho1.Text = .ApplyOn("VC.AutokorrelationWachstumsrate")
            Me.LSigma.Text = .ApplyOn("VC.StandardabweichungWachstumsrate")
            Me.Boxrisikobehaftet.Text = .ApplyOn("VC.Risikobehaftet")
            Me.interpoliert1.Text = .ApplyOn("VC.Konstant")
            Me.interpoliert2.Text = .ApplyOn("VC.KontinuierlichRichtungWachstumsratePhaseZweiSinkend")
        End With
    End Sub
    Public Property Sigma() As Double
        Get
            ' Starts as NaN, so if GetDoubleValue leaves the ByRef variable unchanged, callers get
            ' NaN rather than 0.
            Dim i As Double = Double.NaN
            BoxSigma.GetDoubleValue(i)
            Return i
        End Get
        Set(ByVal value As Double)
            BoxSigma.SetDoubleValue(value)
        End Set
    End Property
    Public Property Rho1() As Double
        Get
            Dim i As Double = Double.NaN
            BoxRho1.GetDoubleValue(i)
            Return i
        End Get
        Set(ByVal value As Double)
            BoxRho1.SetDoubleValue(value)
        End Set
    End Property
    Public Property Rho2() As Double
        Get
            Dim i As Double = Double.NaN
            BoxRho2.GetDoubleValue(i)
            Return i
        End Get
        Set(ByVal value As Double)
            BoxRho2.SetDoubleValue(value)
        End Set
    End Property
    Public Property Risikobehaftet() As Boolean
        Get
            Return Boxrisikobehaftet.Checked
        End Get
        Set(ByVal value As Boolean)
            Boxrisikobehaftet.Checked = value
            ' Called directly so that the enabled states match the new value even when Checked did
            ' not change. If it did change, the CheckedChanged handler also runs, and ValueChanged
            ' is raised twice.
            risikobehaftet_CheckedChanged(Nothing, Nothing)
        End Set
    End Property
    Public Property Fallend() As Boolean
        Get
            Return interpoliert.check
        End Get
        Set(ByVal value As Boolean)
            interpoliert.check = value
        End Set
    End Property
    Private Sub BoxRho2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles BoxRho2.Validated
        ' The keys differ from the property names, for example MeanReversionUmsatz1 for Rho2, so
        ' listeners must match these exact strings.
        RaiseEvent ValueChanged("MeanReversionUmsatz1")
    End Sub

    Private Sub BoxRho1_ValueValidated(ByVal newvalue As Double) Handles BoxRho1.ValueValidated
        RaiseEvent ValueChanged("AutokorrelationUmsatz1")
    End Sub

    Private Sub BoxSigma_ValueValidated(ByVal newvalue As Double) Handles BoxSigma.ValueValidated
        RaiseEvent ValueChanged("StandardabweichungUmsatz1")
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler. A change of choice can therefore raise
    ''' ValueChanged("Fallend") once for each button whose state changes.
    ''' </summary>
    Private Sub interpoliert1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles interpoliert1.CheckedChanged, interpoliert2.CheckedChanged
        RaiseEvent ValueChanged("Fallend")
    End Sub
    ''' <summary>
    ''' The name argument identifies which setting changed, for example "Fallend" or
    ''' "risikobehaftet".
    ''' </summary>
    Public Event ValueChanged(ByVal name As String)
End Class
