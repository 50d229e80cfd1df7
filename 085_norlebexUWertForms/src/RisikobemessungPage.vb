' Shows and edits the risk measurement settings held in a document's UWParameter. The constructor
' fills the controls from those parameters and attaches OnApply to the form's ApplyClicked event,
' and OnApply writes the control values back. Both check the same condition on document, doc and
' Wachstum, so values are written back only if the controls were filled. OnCultureChanged sets
' every caption again from translator keys.
Imports Evdavik.Documents
Imports Evdavik.Aggr
Imports Evdavik.Properties
Imports norlebex.UWert
Imports Evdavik.Formatting
Imports Evdavik.BaseCtrl
Imports Evdavik.Basics

Public Class RisikobemessungPage
    Inherits UserControl
    Implements Evdavik.ICultureChanged

    ''' <summary>
    ''' The document that the constructor reads and OnApply writes to. It can be Nothing, and then
    ''' the page stays empty.
    ''' </summary>
    Protected unt As UWDocument


    Public Sub New(ByVal form As IFormOptions, ByVal unt As UWDocument)
        MyBase.New()

        InitializeComponent()
        AddHandler form.ApplyClicked, AddressOf OnApply
        ResourceCulture.Handle(Me)

        Me.unt = unt
        If unt IsNot Nothing AndAlso unt.doc IsNot Nothing AndAlso unt.Wachstum IsNot Nothing Then

            alpha1.NumberFormat = teldarel.common.currency.unitless
            ' The box shows the complement of the stored factor, and OnApply turns it back, so a
            ' stored 0.3 appears as 0.7.
            alpha1.SetDoubleValue(1.0 - unt.UWParameter.Diversifikationsfaktor)
            alpha1.MinValue = 0.0
            alpha1.MaxValue = 1.0

            R0.NumberFormat = teldarel.common.currency.unitless
            R0.SetDoubleValue(unt.UWParameter.KorrR0)
            cur.Text = unt.Currency.unit


            'Ergebnisbezug
            Dim ergdatatable As New DataTable
            ergdatatable.Columns.Add("Item")
            ergdatatable.Columns.Add("Label")
            ' Stays -1 when no listed item matches the stored name, and then the combo's selection
            ' is left as it is.
            Dim rowIndex As Integer = -1
            Dim rowIndex2 As Integer = -1

            Dim template As Evdavik.Properties.ProviderTemplate = Evdavik.Services._GlobalTemplates.GlobalTemplates(Evdavik.Central.Instance).simtemplate

            'Item-Name von Bemessungsgrundlage
            'ausser die doppelte EinzelWS und GesamtWS  beinhalten Kapital und Absicherung-Liste
            For Each item As String In (From x In Bemessungsgrundlage.NonEmptyPositionen Select x.member.Name).Intersect(From x In template.GetTemplates Where x.DataType = GetType(Double) Select x.Name)

                Dim erg As DataRow
                erg = ergdatatable.NewRow
                erg("Item") = item         'für item
                erg("Label") = CulturePositionLabel.GetLabel(item)   'translate
                ' Rows.Count is read before Add, so it is the index the new row will get. The
                ' comparison ignores case.
                If String.Equals(unt.UWParameter.ergebnisbezug, item, StringComparison.CurrentCultureIgnoreCase) Then rowIndex = ergdatatable.Rows.Count
                If String.Equals(unt.UWParameter.risikobezug, item, StringComparison.CurrentCultureIgnoreCase) Then rowIndex2 = ergdatatable.Rows.Count
                ergdatatable.Rows.Add(erg)
            Next

            'DataView for ComboBox Ergebnisbezug
            Dim ergdatatableview As New DataView(ergdatatable)
            'DataView for ComboBox Risikobezug
            Dim risikodatatableview As New DataView(ergdatatable)
            ' Each combo gets its own DataView, so the two combos keep separate positions in the
            ' table and separate selections.
            Me.Ergebnisbezug.DataSource = ergdatatableview
            Me.Risikobezug.DataSource = risikodatatableview
            'ausgewähltes ergebnisbezug in projekt
            If rowIndex >= 0 Then Me.Ergebnisbezug.SelectedIndex = rowIndex
            If rowIndex2 >= 0 Then Me.Risikobezug.SelectedIndex = rowIndex2

            BoxRisikomass.Items.Add("Var")
            BoxRisikomass.Items.Add("CVar")
            BoxRisikomass.Items.Add("DVar")
            BoxRisikomass.Items.Add("DCVar")
            BoxRisikomass.Items.Add("StdAbw")
            ' The list order must follow the RisikomassTyp numbering, because enum value 1 is
            ' index 0 ("Var"). OnApply adds the 1 back.
            BoxRisikomass.SelectedIndex = unt.UWParameter.Risikomass - 1

            mehrjaehrig.Checked = unt.UWParameter.KorrMehrjaehrig
            einjaehrig.Checked = Not unt.UWParameter.KorrMehrjaehrig
            Kaufpreis.NumberFormat = unt.Currency
            Kaufpreis.SetDoubleValue(unt.UWParameter.kaufpreis)

            ' Index 1 means blockwise and index 0 means not blockwise. OnApply uses the same
            ' mapping.
            blockweise.SelectedIndex = IIf(unt.UWParameter.blockweise, 1, 0)

        End If
    End Sub

    Public Sub OnApply(ByVal bok As Boolean)
        ' Same condition as in the constructor, so the unfilled controls of an empty page never
        ' overwrite the parameters.
        If unt Is Nothing OrElse unt.doc Is Nothing OrElse unt.Wachstum Is Nothing Then Return

        ' A refused entry (marked on its box) leaves the stored value as it was.
        Dim v As Double
        If alpha1.GetDoubleValue(v) Then unt.UWParameter.Diversifikationsfaktor = 1.0 - v
        If R0.GetDoubleValue(v) Then unt.UWParameter.KorrR0 = v
        ' The two references and the risk measure are always stored, while the numeric fields
        ' above and below are stored only when their entries parse.
        unt.UWParameter.ergebnisbezug = CStr(Ergebnisbezug.SelectedValue)
        unt.UWParameter.risikobezug = CStr(Risikobezug.SelectedValue)
        unt.UWParameter.Risikomass = CType(BoxRisikomass.SelectedIndex + 1, RisikomassTyp)
        unt.UWParameter.KorrMehrjaehrig = mehrjaehrig.Checked
        If Kaufpreis.GetDoubleValue(v) Then unt.UWParameter.kaufpreis = v
        ' Only the mehrjaehrig button is read, because einjaehrig was set as its opposite.
        unt.UWParameter.blockweise = blockweise.SelectedIndex = 1

    End Sub

    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        ' The captions are fetched from the current translator on each call, so they follow the
        ' active culture.
        Dim TX As Evdavik.ILocalizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)
        Me.Text = TX("VC.Risikomenge")
        GroupBox2.Text = TX("VC.Risikomenge")

        Label6.Text = TX("VC.MehrjährigeRisikomenge")
        Label5.Text = TX("VC.RealisierbarerMarktpreis")
        Label4.Text = TX("VC.Ergebnisposition")
        Label1.Text = TX("VC.Risikoposition")
        Label10.Text = TX("VC.Diversifikationsfaktor")
        LR0.Text = TX("VC.AutokorrelationDer Risiken")
        mehrjaehrig.Text = TX("VC.Mehrjährig")
        einjaehrig.Text = TX("VC.Einjährig")
        KorrelationBox.Text = TX("VC.Korrelation")
        LabelRisikomass.Text = TX("VC.Risikomaß")


End Sub

End Class
