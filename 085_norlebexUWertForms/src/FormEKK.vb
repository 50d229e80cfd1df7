' Lets the user pick how the cost of equity is determined and shows the resulting rate. setdata
' binds a UnternehmenswertParameter and document, selects the combo entry matching its stored type
' (or the first entry), then recomputes. Choosing a non-manual type swaps in a sub-editor that
' shares the same parameter object, and its EKKChanged event triggers recomputation. Recomputation
' feeds EKKZ the equity ratio of the first plan statement. The Allowed flags decide which combo
' entries exist.
Imports Evdavik
Imports Evdavik.Basics
Imports Evdavik.Documents
Imports Evdavik.Services
Imports System.ComponentModel
Imports teldarel.common
Imports teldarel.data


Public Class FormEKK
    Implements ICultureChanged

#Region "Construction"
    Public Sub New()
        InitializeComponent()
        ResourceCulture.Handle(Me)
        ' Setting Allowed rebuilds the combo, which can fire SelectedIndexChanged before setdata;
        ' that handler returns early because m_uw is still Nothing.
        Allowed = EKKMethods.manuell Or EKKMethods.wertortientiert Or EKKMethods.autonom Or EKKMethods.beta Or EKKMethods.rating
    End Sub

#End Region

#Region "current data"
    Private m_uw As UnternehmenswertParameter
    Private m_editor As Windows.Forms.Control
    Private m_doc As IDocument
#End Region

    Private Sub EKK_ValueValidated(ByVal newvalue As Double) Handles EKK.ValueValidated
        ' The box's percent format (set in OnEKKChanged) parses 5,25 to the fraction 0.0525 the model stores.
        m_uw.eigenkapitalkosten = newvalue
    End Sub

#Region "Input: UnternehmenswertParameter"
    ''' <summary>
    ''' Angabe des grundlegenden Datensatzes (Grunddatensatz)
    ''' </summary>
    Public Sub setdata(ByVal uw As UnternehmenswertParameter, ByVal doc As IDocument)
        m_uw = uw
        AddHandler m_uw.PropertyChanged, AddressOf OnUWChanged
        m_doc = doc

        ' If the stored type is not among the allowed entries, index 0 is used, and the resulting
        ' selection writes that type back into m_uw.
        Dim sel As Boolean = False
        For Each test In EKKTyp.Items
            If (DirectCast(test, EKKItem).typ = m_uw.eigenkapitalzinstyp) Then
                ' Changing the selection raises SelectedIndexChanged, which builds the matching
                ' sub-editor.
                EKKTyp.SelectedItem = test
                sel = True
                Exit For
            End If
        Next
        If Not sel Then EKKTyp.SelectedIndex = 0
        ' Explicit recompute covers cases where no sub-editor calls OnEKKChanged, such as the
        ' manual type or an unchanged selection.
        OnEKKChanged()

    End Sub

    Protected Sub OnUWChanged(ByVal sender As Object, ByVal param As PropertyChangedEventArgs)
        OnEKKChanged()
    End Sub
#End Region

#Region "Comboselection: EKKTyp "
    Private Sub EKKTyp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EKKTyp.SelectedIndexChanged
        If m_uw Is Nothing Then Return
        SuspendLayout()
        ' The handler is detached before disposal so the discarded editor can no longer trigger
        ' recomputation.
        If m_editor IsNot Nothing Then
            Controls.Remove(m_editor)
            Dim box As IEKKBox = m_editor
            RemoveHandler box.EKKChanged, AddressOf OnEKKChanged
            m_editor.Dispose()
            m_editor = Nothing
        End If
        Dim item As EKKItem = DirectCast(EKKTyp.SelectedItem, EKKItem)
        If Not item Is Nothing Then
            m_uw.eigenkapitalzinstyp = item.typ
            Select Case item.typ
                Case EKZinsTyp.Autonom
                    m_editor = New BoxAutonom
                Case EKZinsTyp.Wertorientiert
                    m_editor = New BoxWertorientiert
                Case EKZinsTyp.Beta
                    m_editor = New BoxBeta
                Case EKZinsTyp.Rating
                    m_editor = New BoxRating
                ' Manual has no sub-editor.
                Case Else
            End Select
        End If
        If m_editor IsNot Nothing Then
            m_editor.Location = New Drawing.Point(7, 30)
            Dim box As IEKKBox = m_editor
            box.SetData(m_uw)
            AddHandler box.EKKChanged, AddressOf OnEKKChanged
            Controls.Add(m_editor)
            OnEKKChanged()
        End If
        ' Only the manual type leaves the box editable; a typed value reaches the model through
        ' EKK_ValueValidated.
        EKK.ReadOnly = m_editor IsNot Nothing
        ResumeLayout(False)
        PerformLayout()
    End Sub


  
#End Region

#Region "Calculation: EKKZ"
    ''' <summary>
    ''' Needs m_uw and m_doc set and at least one plan statement, because element 0 is read.
    ''' </summary>
    Private Sub OnEKKChanged()
        EKK.NumberFormat = currency.percenttwodigits
        EKK.SetDoubleValue(m_uw.EKKZ(m_doc, New EKKParamPerYear(m_doc.Get(Of Jahresabschluesse)(JA.PLANJAHRESABSCHLUESSE)(0)!eigenkapitalquote)))
    End Sub
#End Region

#Region "Preferences: Allowed"
    Private m_allowed As EKKMethods

    Public Property Allowed() As EKKMethods
        Get
            Return m_allowed
        End Get
        Set(ByVal value As EKKMethods)
            m_allowed = value
            UpdateAllowed()
        End Set
    End Property

    Private Sub UpdateAllowed()
        EKKTyp.Items.Clear()
        Dim trans As ILocalizeString = _CentralServices.Translator(Central.Instance)
        ' Entries are always added in this fixed order, whatever the flag order; a nonzero AND
        ' result counts as True.
        If (m_allowed And EKKMethods.manuell) Then
            EKKTyp.Items.Add(New EKKItem With {.typ = EKZinsTyp.Manuell, .label = trans("VC.Manuell")})
        End If
        If (m_allowed And EKKMethods.autonom) Then
            EKKTyp.Items.Add(New EKKItem With {.typ = EKZinsTyp.Autonom, .label = trans("VC.Autonome Finanzierung")})
        End If
        If (m_allowed And EKKMethods.wertortientiert) Then
            EKKTyp.Items.Add(New EKKItem With {.typ = EKZinsTyp.Wertorientiert, .label = trans("VC.Wertorientierte Finazierung")})
        End If
        If (m_allowed And EKKMethods.beta) Then
            EKKTyp.Items.Add(New EKKItem With {.typ = EKZinsTyp.Beta, .label = trans("VC.Beta-abhängig")})
        End If
        If (m_allowed And EKKMethods.rating) Then
            EKKTyp.Items.Add(New EKKItem With {.typ = EKZinsTyp.Rating, .label = trans("VC.Rating-abhängig")})
        End If
        ' With only one allowed method, for example Allowed = manuell, the single entry is chosen
        ' implicitly and the combo is hidden.
        EKKTyp.Visible = EKKTyp.Items.Count > 1
    End Sub

#End Region

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    ''' <summary>
    ''' Only the label is retranslated here; combo entry texts are translated when UpdateAllowed
    ''' rebuilds the list.
    ''' </summary>
    Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
        Dim trans As ILocalizeString = _CentralServices.Translator(Central.Instance)
        Label1.Text = trans("VC.Eigenkapitalkosten")
    End Sub

    ''' <summary>
    ''' ToString returns the translated label, so the combo displays it while the enum travels with
    ''' the item.
    ''' </summary>
    Private Class EKKItem
        Public typ As EKZinsTyp
        Public label As String

        Public Overrides Function ToString() As String
            Return label
        End Function
    End Class

End Class
