' A Windows Forms user control that shows a labelled, read-only number with a unit suffix and a
' separate expected-value field. Layout runs in two passes: GetFormAlign reports minimum widths to
' a shared FormAlignLayout, then SetFormAlign places the child controls from the columns that
' layout computed. CreateTransfer binds InputControl to the member named by JAMember. The percent
' flag must be set before Currency is assigned, because the unit text is chosen only inside the
' Currency setter.
Imports Evdavik.Properties
Imports Evdavik.TransferItems
Imports Evdavik.BaseCtrl

Partial Public Class SimpleLine
    Inherits System.Windows.Forms.UserControl
    Implements norlebex.uprofil.IJAControl

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Assigning Color.Transparent to BackColor throws unless this style is enabled first, so
        ' these two lines must stay in this order.
        MyBase.SetStyle(System.Windows.Forms.ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = Color.Transparent
    End Sub

    Public Function CreateTransfer(ByVal container As Object) As TransferItem Implements norlebex.uprofil.IJAControl.CreateTransfer
        ' Without a member name there is nothing to bind, so no transfer is created.
        If m_member Is Nothing Then
            Return Nothing
        Else
            If m_percent Then
                ' Only the percent transfer receives the allownegative flag.
                Return New TransferReadonlyPercent(Me.InputControl, container, m_member, Nothing, m_allownegative)
            Else
                Return New TransferReadOnlyDouble(Me.InputControl, container, m_member, Nothing)
            End If
        End If
    End Function

    Protected m_currency As teldarel.common.currency
    Protected m_member As String
    Protected m_allownegative As Boolean
    Protected m_percent As Boolean

    Public Sub GetFormAlign(ByVal pfl As FormAlignLayout) Implements IFormAlign.GetFormAlign
        pfl(0).InnerMinimum(Me.LabelControl.Text)
        ' The unit label is sized to its measured text plus one pixel of slack.
        Me.CurrencyControl.Width = pfl.g.MeasureString(Me.CurrencyControl.Text, Me.CurrencyControl.Font).Width + 1
        ' Column 1 must fit the input, a 4 px gap, the unit and 10 px padding; for example, an 80
        ' px input and a 20 px unit give 114.
        pfl(1).InnerMinimum(Me.InputControl.Width + 4 + Me.CurrencyControl.Width + 10)
    End Sub

    Public Sub SetFormAlign(ByVal pfl As FormAlignLayout) Implements IFormAlign.SetFormAlign
        Me.LabelControl.Left = pfl(0).InnerLeft
        Me.LabelControl.Width = pfl(0).InnerWidth
        Me.InputControl.Left = pfl(1).InnerLeft
        ' This 4 px gap matches the gap reserved in GetFormAlign.
        Me.CurrencyControl.Left = Me.InputControl.Right + 4

        Me.Erwartungswert.Left = pfl(6).InnerLeft - 6
        Me.Erwartungswert.Width = pfl(6).InnerWidth
        ' The control stretches one pixel past the right edge of column 6, so the expected-value
        ' field fits inside it.
        Me.Width = pfl(6).AbsoluteRight + 1
    End Sub

    Public Sub UpdateErwartungswert(ByVal jahr As Evdavik.Properties.PropertyProvider)
        ' This needs both Currency and JAMember to be set, because the value is looked up by
        ' m_member and formatted with Currency.
        Me.Erwartungswert.Text = Currency.format(jahr(Me.m_member))
    End Sub

    Public Property Label() As String Implements norlebex.uprofil.IJAControl.Label
        Get
            Return Me.LabelControl.Text
        End Get
        Set(ByVal Value As String)
            Me.LabelControl.Text = Value
        End Set
    End Property
    Public ReadOnly Property ErrorControl() As System.Windows.Forms.Control Implements norlebex.uprofil.IJAControl.ErrorControl
        Get
            Return Me.InputControl
        End Get
    End Property
    Public Property Currency() As Evdavik.Formatting.INumberConvertible(Of Double) Implements norlebex.uprofil.IJAControl.Currency
        Get
            Return Me.m_currency
        End Get
        Set(ByVal Value As Evdavik.Formatting.INumberConvertible(Of Double))
            Me.m_currency = Value
            If m_percent Then
                Me.CurrencyControl.Text = "%"
            Else
                Me.CurrencyControl.Text = m_currency.unit
            End If
        End Set
    End Property
    Public Property JAMember() As String Implements norlebex.uprofil.IJAControl.JAMember
        Get
            Return Me.m_member
        End Get
        Set(ByVal Value As String)
            Me.m_member = Value
        End Set
    End Property
    Public Property allownegative As Boolean
        Get
            Return Me.m_allownegative
        End Get
        Set(ByVal Value As Boolean)
            Me.m_allownegative = Value
        End Set
    End Property

    Public Property percent As Boolean
        Get
            Return m_percent
        End Get
        Set(value As Boolean)
            m_percent = value
        End Set
    End Property
    Public Function ToControl() As System.Windows.Forms.Control Implements norlebex.uprofil.IJAControl.ToControl
        Return Me
    End Function
End Class
