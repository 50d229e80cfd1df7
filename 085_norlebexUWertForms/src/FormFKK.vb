''' <summary>
''' Lets the user pick how the debt rate (fremdkapitalzins) is determined and shows that rate as a
''' percentage. Allowed fills the method selector, and setdata binds the model and selects its
''' stored method. The selector's change handler then swaps in a matching editor box: cost,
''' interest, or none for manual entry. The rate box is editable only for manual entry, and every
''' model PropertyChanged and every editor EKKChanged re-reads the rate into it through
''' OnFKKChanged.
''' </summary>
Public Class FormFKK
    Inherits System.Windows.Forms.UserControl
    Implements Evdavik.ICultureChanged

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Evdavik.Basics.ResourceCulture.Handle(Me)

        ' Add any initialization after the InitializeComponent() call.
        Allowed = FKKMethods.kosten Or FKKMethods.zinsen Or FKKMethods.manuell
    End Sub


    ''' <summary>
    ''' The displayed rate is refreshed on any model property change, whichever property changed.
    ''' </summary>
    Protected Sub OnUWChanged(ByVal sender As Object, ByVal param As System.ComponentModel.PropertyChangedEventArgs)
        OnFKKChanged()
    End Sub

    Private Overloads Sub EKK_ValueValidated(ByVal newvalue As Double) Handles FKK.ValueValidated
        ' The box's percent format (set in OnFKKChanged) parses 5,5 to the fraction 0.055 the model stores.
        m_uw.fremdkapitalzins = newvalue
    End Sub

    Private m_uw As UnternehmenswertParameter
    Public Sub setdata(ByVal uw As UnternehmenswertParameter)
        m_uw = uw

        AddHandler m_uw.PropertyChanged, AddressOf OnUWChanged

        ' These indices match the manuell, Zinsen, Kosten order that UpdateAllowed uses when all
        ' methods are allowed. The change event this raises builds the editor box.
        Select Case m_uw.fremdkapitalzinstyp
            Case FKZinsTyp.Manuell
                FKKTyp.SelectedIndex = 0
            Case FKZinsTyp.Zinsen
                FKKTyp.SelectedIndex = 1
            Case FKZinsTyp.Kosten
                FKKTyp.SelectedIndex = 2
        End Select
        OnFKKChanged()

    End Sub


    Private m_editor As System.Windows.Forms.Control
    Private Class FKKItem
        Public typ As FKZinsTyp
        Public label As String
        Public Overloads Overrides Function ToString() As String
            Return label
        End Function
    End Class

    Private Sub FKKTyp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FKKTyp.SelectedIndexChanged
        ' Skips selector changes that occur before setdata has bound a model.
        If m_uw IsNot Nothing Then
            Me.SuspendLayout()
            If m_editor IsNot Nothing Then
                Me.Controls.Remove(m_editor)
                ' The handler is removed before disposing, so the old box no longer triggers
                ' refreshes.
                RemoveHandler DirectCast(m_editor, IEKKBox).EKKChanged, AddressOf OnFKKChanged
                m_editor.Dispose()
                m_editor = Nothing
            End If
            Dim item As FKKItem = DirectCast(FKKTyp.SelectedItem, FKKItem)
            If item IsNot Nothing Then
                m_uw.fremdkapitalzinstyp = item.typ
                Select Case item.typ
                    Case FKZinsTyp.Kosten
                        m_editor = New BoxFKKosten
                    Case FKZinsTyp.Zinsen
                        m_editor = New BoxFKZinsen
                End Select
            End If
            ' Manual entry creates no box. SetData runs before the box is shown, so its controls
            ' start with the model's values.
            If m_editor IsNot Nothing Then
                m_editor.Location = New System.Drawing.Point(7, 30)
                DirectCast(m_editor, IEKKBox).SetData(m_uw)
                AddHandler DirectCast(m_editor, IEKKBox).EKKChanged, AddressOf OnFKKChanged
                Me.Controls.Add(m_editor)
            End If
            OnFKKChanged()
            ' Only manual entry lets the user type the rate; for the other methods the rate is
            ' display only.
            Me.FKK.ReadOnly = (m_uw.fremdkapitalzinstyp <> FKZinsTyp.Manuell)
            Me.ResumeLayout()
            Me.PerformLayout()
        End If
    End Sub

    Private Sub OnFKKChanged()
        FKK.NumberFormat = teldarel.common.currency.percenttwodigits
        FKK.SetDoubleValue(m_uw.fremdkapitalzins)
    End Sub


    Private m_allowed As FKKMethods
    Public Property Allowed() As FKKMethods
        Get
            Return m_allowed
        End Get
        Set(ByVal value As FKKMethods)
            m_allowed = value
            UpdateAllowed()
        End Set
    End Property

    Private Sub UpdateAllowed()
        FKKTyp.Items.Clear()
        ' A nonzero bit test counts as True. Items are added in manuell, Zinsen, Kosten order.
        If (m_allowed And FKKMethods.manuell) Then
            FKKTyp.Items.Add(New FKKItem() With {.typ = FKZinsTyp.Manuell, .label = "manuell"})
        End If
        If (m_allowed And FKKMethods.zinsen) Then
            FKKTyp.Items.Add(New FKKItem() With {.typ = FKZinsTyp.Zinsen, .label = "Zinsen"})
        End If
        If (m_allowed And FKKMethods.kosten) Then
            FKKTyp.Items.Add(New FKKItem() With {.typ = FKZinsTyp.Kosten, .label = "Kosten"})
        End If
        ' With only one allowed method there is nothing to choose, so the selector is hidden.
        FKKTyp.Visible = FKKTyp.Items.Count > 1
    End Sub

    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        With Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)
            Me.Label1.Text = .item("VC.Fremdkapitalkosten")
        End With
    End Sub


End Class
