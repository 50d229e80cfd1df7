' Registers the restructuring extension for a document and provides two form nodes for it. On
' load, the extension moves older plan adjustments held in SaniData into the triangular adjustment
' collection. JahresabschlussNode builds a SaniPlananpassung form over the first plan annual
' statement and fills its lines with currency, fluctuation parameters, triangle adjustments and
' measure totals. It recomputes expected values whenever the triangle adjustments raise
' PropertyChanged. SaniParameterNode binds single parameter fields of a SaniDocument to a
' FormSaniParameter. Both nodes create their form lazily in control(), and their ToForm and
' FromForm use the form field directly, so control() must have run first.
Imports Evdavik.DropZone
Imports norlebex.uprofil.forms
Imports norlebex.uprofil
Imports teldarel.data
Imports System.Drawing
Imports System.Windows.Forms
Imports Evdavik.TransferItems
Imports Evdavik.Aggr
Imports Evdavik.Properties
Imports Evdavik.Documents
Imports Evdavik.Fluctuation
Imports Evdavik.Nodes
Imports Evdavik.Infrastructure.Attributes

#Region "Property definitions"
''' <summary>
''' Document extension that adds the restructuring data, the triangular adjustments and a cached
''' expected-value member to each document it is attached to.
''' </summary>
<Evdavik.Infrastructure.Attributes.ExtensionAttribute("Sanierung", "Sanierung")>
Public Class SaniExtension
    Inherits Evdavik.Documents.Extension
    ''' <summary>
    ''' Registers three specifications: the Sani data block, the DREIECK adjustment collection, and
    ''' a computed member over IPeriodModification.
    ''' </summary>
    Public Sub New()
        MyBase.AddSpecification(Sani.Data.DefaultSpecification("Sanierung"))
        ' The triangular plan adjustments and their expected value (plan adjustment node, report JASanierung)
        MyBase.AddSpecification(Evdavik.Aggr.Basics.DREIECK.DefaultSpecification("Dreieck"))
        ' The expected value is computed by SaniAnpassungenErwartungswertMember and cached under
        ' the key "VC.DREIECK.ERWARTUNGSWERT", so readers of that key get the cached result rather
        ' than a fresh computation.
        MyBase.AddSpecification(New Evdavik.Documents.CachedComputedMemberSpecification(Of Evdavik.Aggr.IPeriodModification, Evdavik.Aggr.SaniAnpassungenErwartungswertMember)("VC.DREIECK.ERWARTUNGSWERT"))
        m_DisplayName = "Sanierungs- und Beteiligungsfähigkeit"
    End Sub

    ''' <summary>
    ''' Migration step run after each load: older adjustments stored in SaniData.SaniAnpassungen are
    ''' moved into the DREIECK collection.
    ''' </summary>
    Public Overrides Sub AfterLoadData(ByVal de As Evdavik.Documents.DocExtension)
        MyBase.AfterLoadData(de)
        ' Move previous anpassungen into dreieck.
        Dim sc As SaniData = de.document.Get(Sani.Data)
        Dim dc As SaniAnpassungen = de.document.Get(Evdavik.Aggr.Basics.DREIECK)
        ' The plain And evaluates both Is Nothing checks; migration happens only when both the
        ' Sani data and the triangle exist.
        If Not sc Is Nothing And Not dc Is Nothing Then
            If Not sc.SaniAnpassungen Is Nothing Then
                For Each an As SaniAnpassung In sc.SaniAnpassungen.anpassungen
                    ' Older member names are matched case-insensitively through ToLower and mapped
                    ' to fluctuation members, e.g. "ForderungenLuL" becomes "forderungenlul" and
                    ' maps to Schwankung.debitoren; names not listed keep their member unchanged.
                    Select Case CStr(an.member.Name).ToLower
                        Case "forderungenlul"
                            an.member = norlebex.Jitter.Schwankung.debitoren
                        Case "sonstigeraufwand"
                            an.member = norlebex.Jitter.Schwankung.sonstiges
                        Case "vorratsvermoegen"
                            an.member = norlebex.Jitter.Schwankung.vorraete
                        Case "materialaufwand"
                            an.member = norlebex.Jitter.Schwankung.material
                        Case "verbindlichkeitenlul"
                            an.member = norlebex.Jitter.Schwankung.kreditoren
                        Case "umsatz"
                            an.member = norlebex.Jitter.Schwankung.menge
                        Case "personalaufwand"
                            an.member = norlebex.Jitter.Schwankung.personal
                    End Select
                    ' Each adjustment is stored in the triangle under its possibly remapped
                    ' member.
                    dc(an.member) = an
                Next an
                ' Clearing the old list means a later load finds Nothing and skips the migration.
                sc.SaniAnpassungen = Nothing
            End If
        End If
    End Sub
End Class

Namespace forms

    ''' <summary>
    ''' Input form for plan adjustments, with a reference control on top and three line boxes for
    ''' profit and loss, assets and liabilities.
    ''' </summary>
    Public Class SaniPlananpassung
        Inherits norlebex.uprofil.forms.Input

        Public Event ForceUpdate()

        ''' <summary>
        ''' Its UnsafeDisabled checkbox enables or disables all three boxes through
        ''' OnCheckedChanged.
        ''' </summary>
        Public reference As PlanReferenceControl
        Sub New(ByVal jt As PropertyTemplate)
            MyBase.New(jt, String.Empty, Nothing)
        End Sub

        ''' <summary>
        ''' Creates exactly three boxes; CreateLines, OnCheckedChanged and the attachment methods
        ''' address them by index 0 to 2 in this order.
        ''' </summary>
        Public Overrides Sub CreateBoxes()
            reference = New PlanReferenceControl
            reference.Name = "Reference"
            Controls.Add(reference)
            AddHandler reference.UnsafeDisabled.CheckedChanged, AddressOf OnCheckedChanged
            m_boxes = New Evdavik.BaseCtrl.GenericJABox(2) {New Evdavik.BaseCtrl.GenericJABox, New Evdavik.BaseCtrl.GenericJABox, New Evdavik.BaseCtrl.GenericJABox}
            m_boxes(0).Text = "GuV"
            m_boxes(1).Text = "Bilanz-Aktivseite"
            m_boxes(2).Text = "Bilanz-Passivseite"
        End Sub

        ''' <summary>
        ''' Each group first sets the current box, and Addline appends to whichever box is current.
        ''' The second argument is the fluctuation key, the third makes the label bold, the fourth
        ''' is the measure key.
        ''' </summary>
        Public Overrides Sub CreateLines()
            box = m_boxes(0)
            Me.Addline("umsatz", "menge", True, "umsatzquote")
            Me.Addline("Materialaufwand", "material", False, "materialkostenquote")
            Me.Addline("Personalaufwand", "personal", False, "personalkostenquote")
            Me.Addline("sonstigeraufwand", "sonstiges", False, "sonstigekostenquote")

            Me.Addline("EBITDA", Nothing, True)
            Me.Addline("abschreibungen", "abschreibungen", False)
            Me.Addline("EBIT", Nothing, True)
            Me.Addline("zinsaufwendungen", Nothing, False)
            ' No fluctuation key but a measure key, so this becomes an AnpassungLine with its risk
            ' and range columns hidden.
            Me.Addline("aoAufwendungen", Nothing, False, "Restkosten")

            Me.Addline("ErgebnisVorSteuer", Nothing, True)

            box = m_boxes(1)
            Me.Addline("ImmobileSA", "immobilesa", False, "sachanlagenquote")
            Me.Addline("mobileSA", "mobilesa", False, "sachanlagenquote")
            Me.Addline("vorratsvermoegen", "vorraete", False, "vorratsvermoegenquote")
            Me.Addline("ForderungenLuL", "debitoren", False, "forderungenlulquote")
            Me.Addline("restlicheAktiva", Nothing, False)
            Me.Addline("liquideMittel", Nothing, False)

            Me.Addline("BilanzsummeAktiv", Nothing, True)

            box = m_boxes(2)
            Me.Addline("Eigenkapital", Nothing, True, "eigenkapitalaenderung")
            Me.Addline("rueckstellungen", "rueckstellungen", False)

            Me.Addline("verbindlichkeitenBanken", Nothing, True)
            Me.Addline("verbindlichkeitenLuL", "kreditoren", False, "verbindlichkeitenlulquote")
            Me.Addline("restlichePassiva", Nothing, False)

            Me.Addline("BilanzsummePassiv", Nothing, True)
        End Sub

        ''' <summary>
        ''' The incoming container must be a PropertyProvider; it is wrapped in a PropertyTransfer
        ''' that all boxes share.
        ''' </summary>
        Public Overrides Sub CreateTransferers(ByVal t As Evdavik.Transferer, ByVal container As Object)
            container = New norlebex.uprofil.forms.Input.PropertyTransfer(DirectCast(container, PropertyProvider))
            For Each box As Evdavik.BaseCtrl.GenericJABox In m_boxes
                CreateTransferersC(box, t, container)
            Next box
        End Sub

        ''' <summary>
        ''' A control can be both an IJAControl and a PlanSteuerControl, and then it adds two
        ''' transfers.
        ''' </summary>
        Protected Sub CreateTransferersC(ByVal ja As Evdavik.BaseCtrl.GenericJABox, ByVal t As Evdavik.Transferer, ByVal container As Object)
            For Each c As Control In ja.Controls
                If TypeOf c Is norlebex.uprofil.IJAControl Then
                    t.add(DirectCast(c, norlebex.uprofil.IJAControl).CreateTransfer(container))
                End If
                If TypeOf c Is norlebex.uprofil.PlanSteuerControl Then
                    t.add(DirectCast(c, norlebex.uprofil.PlanSteuerControl).CreateExtraTransfer(container))
                End If
            Next c
        End Sub


        ''' <summary>
        ''' The Graphics object is only needed to measure during alignment and is disposed right
        ''' after.
        ''' </summary>
        Public Overrides Sub DoLayout()
            Dim g As Graphics = CreateGraphics()
            Dim a As New Evdavik.BaseCtrl.FormAlignLayout(g)
            a.FormAlign(Me)
            g.Dispose()
        End Sub


        ''' <summary>
        ''' Boxes start 6 pixels below the reference control, so CreateBoxes must have created it
        ''' first.
        ''' </summary>
        Public Overrides ReadOnly Property GenericTopLine() As Integer
            Get
                Return reference.Bottom + 6
            End Get
        End Property


        ''' <summary>
        ''' Chooses the line type. With a fluctuation or measure key, e.g. ("umsatz", "menge", True,
        ''' "umsatzquote"), an AnpassungLine is built. With neither, e.g. ("EBITDA", Nothing, True),
        ''' a SimpleLine is built that only shows the member's value.
        ''' </summary>
        Protected Sub Addline(ByVal member As String, ByVal schwankung As String, ByVal bold As Boolean, Optional ByVal detMassnahme As String = "")
            If Not String.IsNullOrEmpty(schwankung) Or Not String.IsNullOrEmpty(detMassnahme) Then
                Dim line As New AnpassungLine(member, schwankung, detMassnahme)
                line.Label = GetLabel(member, "{0}")
                If bold Then
                    line.ToControl.Font = New Drawing.Font(line.ToControl.Font, Drawing.FontStyle.Bold)
                End If
                line.ToControl.Name = member
                ' Without a fluctuation key, the seven risk, range and percent controls have no
                ' data, so they are hidden and only the measure part stays.
                If String.IsNullOrEmpty(schwankung) Then
                    line.Risiko.Visible = False
                    line.Minimum.Visible = False
                    line.Maximum.Visible = False
                    line.Normal.Visible = False
                    line.MinProzent.Visible = False
                    line.MaxProzent.Visible = False
                    line.NormProzent.Visible = False
                End If
                box.AddLine(line, line.ToControl.Height)
            Else
                Dim p As PropertyValueTemplate = DirectCast(m_jt, ProviderTemplate).GetTemplate(member)
                Dim line As New SimpleLine
                line.Label = GetLabel(member, "{0}")
                If bold Then
                    line.ToControl.Font = New Drawing.Font(line.ToControl.Font, Drawing.FontStyle.Bold)
                End If
                ' JAMember binds the simple line to the named member of the plan statement.
                line.JAMember = member
                line.ToControl.Name = member
                box.AddLine(line, line.ToControl.Height)
            End If
        End Sub


        ''' <summary>
        ''' All three boxes follow the checkbox together; when it is checked, nothing in the boxes
        ''' can be edited.
        ''' </summary>
        Protected Sub OnCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            m_boxes(0).Enabled = Not reference.UnsafeDisabled.Checked
            m_boxes(1).Enabled = Not reference.UnsafeDisabled.Checked
            m_boxes(2).Enabled = Not reference.UnsafeDisabled.Checked
        End Sub

        ''' <summary>
        ''' Only controls whose exact type is AnpassungLine are matched, and their attachment lists
        ''' are read from SaniData keyed by each line's Name. GetAttachments writes them back the
        ''' same way.
        ''' </summary>
        Public Sub SetAttachments(ByVal data As SaniData)
            For Each c As Control In m_boxes
                For Each co In c.Controls
                    If co.GetType Is GetType(AnpassungLine) Then
                        DirectCast(co, AnpassungLine).AttList = data(DirectCast(co, AnpassungLine).Name)
                    End If
                Next co
            Next c
        End Sub

        Public Sub GetAttachments(ByVal data As SaniData)
            For Each c As Control In m_boxes
                For Each co In c.Controls
                    If co.GetType Is GetType(AnpassungLine) Then
                        data(DirectCast(co, AnpassungLine).Name) = DirectCast(co, AnpassungLine).AttList
                    End If
                Next co
            Next c
        End Sub

    End Class

End Namespace
#End Region

#Region "nodes"
#Region "Sanierung Jahresabschluss"
''' <summary>
''' Node for the plan adjustment view. It keeps wrappers for the document's data blocks and keeps
''' expected values current with the triangle.
''' </summary>
<NodeAttribute("SANIANPASSUNG", "Sanierung Plananpassung")>
Public Class JahresabschlussNode
    Inherits Evdavik.Nodes.FormNode
    Protected form As norlebex.Sanierung.forms.SaniPlananpassung
    ''' <summary>
    ''' The FastWrap fields are created anew in OnSetDocument for each document set on the node.
    ''' </summary>
    Protected anpassungen As Evdavik.Documents.FastWrap(Of SaniAnpassungen)
    Protected planungen As Evdavik.Documents.FastWrap(Of Jahresabschluesse)
    Protected pp As Evdavik.Documents.FastWrap(Of PlanParameter)
    Protected currency As Evdavik.Documents.FastWrap(Of teldarel.common.currency)
    Protected sanidata As Evdavik.Documents.FastWrap(Of SaniData)
    Protected detMassnahmen As Evdavik.Documents.FastWrap(Of Evdavik.Properties.PropertyProvider)

    ''' <summary>
    ''' The handler is removed from the previous document's triangle before rewrapping. Otherwise
    ''' changes there would keep updating this node, and the handler would be added twice.
    ''' </summary>
    Protected Overrides Sub OnSetDocument()
        MyBase.OnSetDocument()
        If Not anpassungen Is Nothing AndAlso Not anpassungen.Content Is Nothing Then
            RemoveHandler anpassungen.Content.PropertyChanged, AddressOf OnAnpassungenPropertyChanged
        End If
        anpassungen = Evdavik.Aggr.Basics.DREIECK.Wrap(m_document)
        ' Content is dereferenced directly, so the document must contain a DREIECK collection.
        AddHandler anpassungen.Content.PropertyChanged, AddressOf OnAnpassungenPropertyChanged

        planungen = teldarel.data.JA.PLANJAHRESABSCHLUESSE.Wrap(m_document)
        pp = teldarel.data.JA.PLANPARAMETER.Wrap(m_document)
        currency = Evdavik.Aggr.Allg.CURRENCYChangable.Wrap(m_document)
        sanidata = norlebex.Sanierung.Sani.Data.Wrap(m_document)
        detMassnahmen = norlebex.Massnahmen.MN.MASSNAHMENSUMME.Wrap(m_document)
    End Sub

    ''' <summary>
    ''' The form and its transferers are built once; the transferers bind to the first plan annual
    ''' statement, and AutoUpdate is switched on.
    ''' </summary>
    Public Overrides Function control() As System.Windows.Forms.Control
        If form Is Nothing Then
            CreateForm()
            m_transfer = New Evdavik.Transferer(form)
            m_transfer.AutoUpdate = True
            form.CreateTransferers(m_transfer, planungen.Content(0))
        End If
        Return form
    End Function

    ''' <summary>
    ''' Overridable so derived nodes can supply another form; the template comes from the first plan
    ''' statement.
    ''' </summary>
    Public Overridable Sub CreateForm()
        form = New norlebex.Sanierung.forms.SaniPlananpassung(DirectCast(DirectCast(planungen.Content(0), Evdavik.Properties.PropertyProvider).Template, Evdavik.Properties.PropertyTemplate))
    End Sub

    ''' <summary>
    ''' Base transfer first, then each line gets currency, fluctuation parameters, the triangle and
    ''' the measure totals. The expected values are computed last so they reflect all of these.
    ''' </summary>
    Public Overrides Sub ToForm()
        MyBase.ToForm()
        form.SetCurrency(currency.Content)
        Dim ja As Evdavik.BaseCtrl.GenericJABox
        For Each ja In form.m_boxes
            For Each c As Control In ja.Controls
                If TypeOf c Is IJAControl Then
                    DirectCast(c, IJAControl).Currency = currency.Content
                End If
                If TypeOf c Is AnpassungLine Then
                    DirectCast(c, AnpassungLine).SetSchwankungsparameter(pp.Content)
                    DirectCast(c, AnpassungLine).SetDreieck(anpassungen.Content)
                    DirectCast(c, AnpassungLine).UpdateSichereMassnahme(Me.detMassnahmen.Content)
                End If
            Next c
        Next ja

        ' Setting Checked raises CheckedChanged when the value changes, which enables or disables
        ' the boxes to match the stored flag.
        form.reference.UnsafeDisabled.Checked = anpassungen.Content.Disabled
        form.SetAttachments(sanidata.Content)

        UpdateErwartungswerte()
    End Sub

    Protected Sub OnAnpassungenPropertyChanged(ByVal sender As Object, ByVal args As System.ComponentModel.PropertyChangedEventArgs)
        UpdateErwartungswerte()
    End Sub


    ''' <summary>
    ''' Builds the expected-value container before the form check; if no form exists yet, control()
    ''' creates it so the lines can be updated.
    ''' </summary>
    Public Sub UpdateErwartungswerte()
        Dim container As Evdavik.Properties.PropertyProvider = Me.CreatePlanErwartungswerte()
        If form Is Nothing Then control()
        Dim ja As Evdavik.BaseCtrl.GenericJABox
        For Each ja In form.m_boxes
            For Each c As Control In ja.Controls
                If TypeOf c Is IJAControl Then
                    DirectCast(c, IJAControl).Currency = currency.Content
                End If
                If TypeOf c Is AnpassungLine Then
                    DirectCast(c, AnpassungLine).UpdateErwartungswert(container)
                End If
                If TypeOf c Is SimpleLine Then
                    DirectCast(c, SimpleLine).UpdateErwartungswert(container)
                End If
            Next c
        Next ja

    End Sub

    ''' <summary>
    ''' After the base transfer, the disabled flag and the attachment lists are written back to the
    ''' document.
    ''' </summary>
    Public Overrides Sub FromForm()
        MyBase.FromForm()
        anpassungen.Content.Disabled = form.reference.UnsafeDisabled.Checked
        form.GetAttachments(sanidata.Content)
    End Sub

    ''' <summary>
    ''' Builds an alternative copy of the first plan statement with the simulation template. If a
    ''' modification list for all measures is registered, it is applied at index 0; otherwise the
    ''' plain alternative is returned.
    ''' </summary>
    Public Function CreatePlanErwartungswerte() As Evdavik.Properties.PropertyProvider
        Dim container As Evdavik.Properties.PropertyProvider _
            = New teldarel.data.JAAlternativeManager(planungen.Content(0), GlobalTemplates.Templates.simtemplate).Alternative

        Dim ml As Evdavik.Aggr.ModificationList = Modification.Register.Get(norlebex.Massnahmen.MN.AlleMassnahmen, Me.Document)
        If Not ml Is Nothing Then ml.Apply(container, 0)

        Return container
    End Function

End Class
#End Region

''' <summary>
''' Node for the restructuring parameters, bound through a SaniDocument view of the current
''' document.
''' </summary>
<NodeAttribute("SANIPARAMETER", "Sanierung Parameter")>
Public Class SaniParameterNode
    Inherits Evdavik.Nodes.FormNode
    Protected form As FormSaniParameter
    Protected data As SaniDocument

    Protected Overrides Sub OnSetDocument()
        MyBase.OnSetDocument()
        ' A new SaniDocument is created each time a document is set, so the transfers made in
        ' control() bind to data.sp of the document present at that time.
        data = New SaniDocument(m_document)
    End Sub

    ''' <summary>
    ''' Each transfer item links a form field to a named property of data.sp; the last one links two
    ''' radio buttons to the Boolean EternityFinanzrating.
    ''' </summary>
    Public Overrides Function control() As System.Windows.Forms.Control
        If form Is Nothing Then
            CreateForm()
            m_transfer = New Evdavik.Transferer(form)
            m_transfer.AutoUpdate = True
            m_transfer.add(New Evdavik.TransferItems.TransferDouble(form.Beratung, data.sp, "Beratung", Nothing, False, Nothing, Nothing))
            m_transfer.add(New Evdavik.TransferItems.TransferDouble(form.Sonstiges, data.sp, "Sonstiges", Nothing, False, Nothing, Nothing))
            m_transfer.add(New Evdavik.TransferItems.TransferDouble(form.EKZInvestor, data.sp, "EKZInvestor", Nothing, False, Nothing, Nothing))
            m_transfer.add(New Evdavik.TransferItems.TransferDouble(form.ZuflussGesellschafter, data.sp, "ZuflussGesellschafter", Nothing, False, Nothing, Nothing))
            m_transfer.add(New Evdavik.TransferItems.TransferPercent(form.AnteilAmUnternehmen, data.sp, "AnteilAmUnternehmen", Nothing, False, Nothing, Nothing))
            m_transfer.add(New Evdavik.TransferItems.TransferCheckbox(form.IndikatorExpectedLoss, data.sp, "IndikatorExpectedLoss"))
            m_transfer.add(New Evdavik.TransferItems.TransferPercent(form.Steuersatz, data.sp, "SaniSteuersatz", Nothing, False, Nothing, Nothing))
            m_transfer.add(New Evdavik.TransferItems.TransferRadio(Of Boolean)(form.RadioButton1, form.EternityFinanzrating, data.sp, "EternityFinanzrating"))
        End If
        Return form

    End Function
    Public Overridable Sub CreateForm()
        form = New FormSaniParameter
    End Sub

    ''' <summary>
    ''' The handover date is not covered by a transfer item, so it is copied to the date picker
    ''' here.
    ''' </summary>
    Public Overrides Sub ToForm()
        MyBase.ToForm()
        form.SetCurrency(data.currency, data)
        form.DateTimePicker1.Value = data.sp.uebergabetag
    End Sub

    ''' <summary>
    ''' After the base transfer, GetData reads the form's remaining values into the SaniDocument.
    ''' </summary>
    Public Overrides Sub FromForm()
        MyBase.FromForm()
        form.GetData(data)
    End Sub

End Class
#End Region
