' Displays one adjustment row in a Windows Forms layout: a label, an input bound through a
' transfer item, a deterministic measure value, a minimum/normal/maximum triangle edited in
' percent, an expected value and a risk figure. The constructor stores a member key, a fluctuation
' key string and a measure key. The Set and Update methods later use those keys to fill the
' displayed fields from plan parameters and property providers. Edits to the three triangle
' controls are written back into the SaniAnpassung that SetDreieck fetched, so SetDreieck must run
' first. GetFormAlign reports minimum widths for columns 0 to 7, and SetFormAlign then places the
' children in those columns.
Imports norlebex.uprofil
Imports teldarel.common
Imports System.ComponentModel
Imports Evdavik.BaseCtrl
Imports Evdavik.Aggr
Imports Evdavik.TransferItems
Imports teldarel.data
Imports Evdavik.Properties
Imports Evdavik.Attachments

Partial Public Class AnpassungLine
    Implements IJAControl

#Region "Constructor"

    ''' <summary>
    ''' schwankung holds one or more keys separated by semicolons: SetSchwankungsparameter splits
    ''' it, while SetDreieck uses the whole string as a single key. detMassnahme is the key read by
    ''' UpdateSichereMassnahme.
    ''' </summary>
    Public Sub New(ByVal jamember As String, ByVal schwankung As String, ByVal detMassnahme As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' Setting Transparent only works because SupportsTransparentBackColor was enabled just
        ' before; without that style WinForms rejects the assignment with an ArgumentException.
        Me.BackColor = System.Drawing.Color.Transparent
        Me.m_member = jamember
        Me.schwankung = schwankung
        Me.detMassnahme = detMassnahme
    End Sub

#End Region

#Region "IJAControl Member"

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
            Return InputControl
        End Get
    End Property

    Protected m_currency As teldarel.common.currency
    ''' <summary>
    ''' The setter only refreshes the unit label, showing "%" in percent mode, so percent should be
    ''' set before Currency for the label to match.
    ''' </summary>
    Public Property Currency() As Evdavik.Formatting.INumberConvertible(Of Double) Implements norlebex.uprofil.IJAControl.Currency
        Get
            Return m_currency
        End Get
        Set(ByVal Value As Evdavik.Formatting.INumberConvertible(Of Double))
            m_currency = Value
            If m_percent Then
                Me.CurrencyControl.Text = "%"
            Else
                Me.CurrencyControl.Text = m_currency.unit
            End If
        End Set
    End Property

    Protected m_member As String
    Public Property JAMember() As String Implements norlebex.uprofil.IJAControl.JAMember
        Get
            Return Me.m_member
        End Get
        Set(ByVal Value As String)
            Me.m_member = Value
        End Set
    End Property

    Protected m_allownegative As Boolean
    Public Property allownegative() As Boolean
        Get
            Return m_allownegative
        End Get
        Set(ByVal Value As Boolean)
            m_allownegative = Value
        End Set
    End Property

    Protected m_percent As Boolean
    Public Property percent() As Boolean
        Get
            Return m_percent
        End Get
        Set(ByVal Value As Boolean)
            m_percent = Value
        End Set
    End Property

    Public Function ToControl() As System.Windows.Forms.Control Implements norlebex.uprofil.IJAControl.ToControl
        Return Me
    End Function

    Private schwankung As String
    Private detMassnahme As String

    ''' <summary>
    ''' Compounds all fluctuations as the product of (1 + draw) minus 1; for example, draws of 0.1
    ''' and -0.05 give 1.1 * 0.95 = 1.045, shown as "4.5%". An empty or Nothing schwankung compares
    ''' equal to "" in VB, so Risiko is then left unchanged.
    ''' </summary>
    Public Sub SetSchwankungsparameter(ByVal pp As PlanParameter)
        If schwankung <> "" Then
            Dim werte() As String = schwankung.Split(";"c)
            Dim resultat As Double = 1
            For Each wert As String In werte
                resultat *= 1 + pp.normalverteilt(wert)
            Next
            Risiko.Text = (resultat - 1).ToString("0.0%")
        End If
    End Sub

    ''' <summary>
    ''' Stays Nothing until SetDreieck runs; the ValueValidated handlers ignore edits while it is
    ''' Nothing.
    ''' </summary>
    Protected m_anpassung As SaniAnpassung

    ''' <summary>
    ''' Keeps a reference to the looked-up object, so later triangle edits change it directly in sa
    ''' rather than a copy held by this row.
    ''' </summary>
    Public Sub SetDreieck(ByVal sa As SaniAnpassungen)
        If Not String.IsNullOrEmpty(schwankung) Then
            m_anpassung = sa(schwankung)
            Minimum.SetPercentValue(m_anpassung.minimum)
            Normal.SetPercentValue(m_anpassung.normal)
            Maximum.SetPercentValue(m_anpassung.maximum)
        End If
    End Sub

    ''' <summary>
    ''' Formats this row's member value from jahr with Currency, so Currency must be set before this
    ''' is called.
    ''' </summary>
    Public Sub UpdateErwartungswert(ByVal jahr As PropertyProvider)
        Me.Erwartungswert.Text = Currency.format(jahr(m_member))
    End Sub

    ''' <summary>
    ''' The two named keys are amounts and get the currency format; every other key is shown as a
    ''' percentage, e.g. 0.125 becomes "12.5%".
    ''' </summary>
    Public Sub UpdateSichereMassnahme(ByVal detMassnahmen As PropertyProvider)
        If Not String.IsNullOrEmpty(detMassnahme) Then
            If detMassnahme = "eigenkapitalaenderung" Or detMassnahme = "Restkosten" Then
                Me.SichereMassnahme.Text = Currency.format(detMassnahmen(detMassnahme))
            Else
                Me.SichereMassnahme.Text = detMassnahmen(detMassnahme).ToString("0.0%")
            End If
        End If

    End Sub


#End Region

#Region "Create Transferitems"
    ''' <summary>
    ''' Without a member the row takes part in no transfer; in percent mode the percent transfer
    ''' receives the allownegative flag, otherwise a plain double transfer is used.
    ''' </summary>
    Public Function CreateTransfer( _
         ByVal container As Object _
         ) As Evdavik.TransferItems.TransferItem Implements norlebex.uprofil.IJAControl.CreateTransfer
        If m_member Is Nothing Then Return Nothing
        If m_percent Then
            Return New TransferReadonlyPercent(InputControl, container, m_member, Nothing, m_allownegative)
        End If
        Return New TransferReadOnlyDouble(InputControl, container, m_member, Nothing)
    End Function

#End Region

#Region "FormAlign"

    ''' <summary>
    ''' Column 0 fits the measured label text plus 1 pixel. CurrencyControl is resized to its text
    ''' here, and SetFormAlign's positions rely on that width. Columns 1 to 5 sum child widths with
    ''' 4-pixel gaps plus 10 padding, e.g. 80 + 4 + 20 + 10 = 114. Columns 6 and 7 get a fixed 70.
    ''' </summary>
    Public Sub GetFormAlign(ByVal pfl As FormAlignLayout) Implements IFormAlign.GetFormAlign
        pfl(0).InnerMinimum(CInt(pfl.g.MeasureString(LabelControl.Text, LabelControl.Font).Width) + 1)
        CurrencyControl.Width = CInt(pfl.g.MeasureString(CurrencyControl.Text, CurrencyControl.Font).Width) + 1
        pfl(1).InnerMinimum(InputControl.Width + 4 + CurrencyControl.Width + 10)
        pfl(2).InnerMinimum(Note.Width + 4 + SichereMassnahme.Width + 4 + CurrencyControl2.Width + 10)
        pfl(3).InnerMinimum(Minimum.Width + 4 + MinProzent.Width + 10)
        pfl(4).InnerMinimum(Normal.Width + 4 + NormProzent.Width + 10)
        pfl(5).InnerMinimum(Maximum.Width + 4 + MaxProzent.Width + 10)
        pfl(6).InnerMinimum(70)
        pfl(7).InnerMinimum(70)

    End Sub

    ''' <summary>
    ''' Places each child at the left edge of its column, as computed by the layout from
    ''' GetFormAlign's minimums; paired controls follow their partner with a 4-pixel gap.
    ''' </summary>
    Public Sub SetFormAlign(ByVal pfl As FormAlignLayout) Implements IFormAlign.SetFormAlign
        LabelControl.Left = pfl(0).InnerLeft
        LabelControl.Width = pfl(0).InnerWidth

        InputControl.Left = pfl(1).InnerLeft
        CurrencyControl.Left = InputControl.Right + 4



        ' Reasserts the column 2 minimum from the same widths as GetFormAlign before its three
        ' controls are chained left to right.
        pfl(2).InnerMinimum(Note.Width + 4 + SichereMassnahme.Width + 4 + CurrencyControl2.Width + 10)
        Note.Left = pfl(2).InnerLeft
        SichereMassnahme.Left = Note.Left + Note.Width + 4
        CurrencyControl2.Left = SichereMassnahme.Left + SichereMassnahme.Width + 4


        Minimum.Left = pfl(3).InnerLeft
        MinProzent.Left = Minimum.Right + 4

        Normal.Left = pfl(4).InnerLeft
        NormProzent.Left = Normal.Right + 4

        Maximum.Left = pfl(5).InnerLeft
        MaxProzent.Left = Maximum.Right + 4


        ' The value fields in columns 6 and 7 are shifted 6 pixels left of the inner edge but keep
        ' the full inner width.
        Erwartungswert.Left = pfl(6).InnerLeft - 6
        Erwartungswert.Width = pfl(6).InnerWidth

        Risiko.Left = pfl(7).InnerLeft - 6
        Risiko.Width = pfl(7).InnerWidth

        ' The row ends one pixel past the last column's absolute right edge.
        Me.Width = pfl.LastColumn.AbsoluteRight + 1
    End Sub

#End Region

    ''' <summary>
    ''' Copies the current attachment items into the dialog, each wrapped in EncString. On OK, the
    ''' list is rebuilt from the first column of the formatter's matrix; on cancel, m_att is left
    ''' untouched.
    ''' </summary>
    Private Sub Note_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Note.Click
        Using af As New AttachmentForm
            af.links = New AttachmentListe
            If Not m_att Is Nothing Then
                For Each elem As String In m_att.items
                    af.links.Add(New EncString(elem))
                Next
            End If
            Dim lrf As New AttachmentRowsetFormatter(af.links, af.HeadedTable1, af.toolbar)

            If (af.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                ' When there was no list and the dialog ends empty, m_att stays Nothing instead of
                ' becoming an empty list.
                If (m_att Is Nothing And lrf.Rowset.Count = 0) Then
                    Return
                End If
                ' A new list replaces the old one, so a caller still holding the previous AttList
                ' from the property keeps the old contents.
                m_att = New Evdavik.Attachments.AttList
                For index As Integer = 0 To lrf.matrix.Rows - 1
                    m_att.Add(CType(CType(lrf.matrix, Evdavik.Elements.Table.BaseTableMatrix).item(index, 0).Value, String))
                Next
            End If
        End Using
    End Sub

    Public Property AttList() As Evdavik.Attachments.AttList
        Get
            Return m_att
        End Get
        Set(ByVal Value As Evdavik.Attachments.AttList)
            m_att = Value
        End Set
    End Property
    Protected m_att As Evdavik.Attachments.AttList

    ''' <summary>
    ''' The control reports percent, so the value is stored as a fraction, e.g. 15 becomes 0.15.
    ''' Edits made before SetDreieck are dropped.
    ''' </summary>
    Private Sub Maximum_ValueValidated(ByVal newvalue As Double) Handles Maximum.ValueValidated
        If Not m_anpassung Is Nothing Then
            m_anpassung.maximum = newvalue / 100
        End If
    End Sub

    Private Sub Normal_ValueValidated(ByVal newvalue As Double) Handles Normal.ValueValidated
        If Not m_anpassung Is Nothing Then
            m_anpassung.normal = newvalue / 100
        End If
    End Sub

    Private Sub Minimum_ValueValidated(ByVal newvalue As Double) Handles Minimum.ValueValidated
        If Not m_anpassung Is Nothing Then
            m_anpassung.minimum = newvalue / 100
        End If
    End Sub
End Class
