' Registers an "Anlagespiegel" document extension and the tree nodes that edit its content. The
' extension declares the asset-inventory and leasing-inventory specifications, builds the asset
' inventory as a data object, and adds planning and "Sim" template modifiers when it loads.
' AnlagenInventarNode owns the overview form and puts one child node under itself for each asset
' (generic or not) and, when leasing is shown, for each plain leasing contract. Inventory events
' keep the children in step with the data. Each child node follows its own object's activate,
' rename and delete events. On ToForm a child pushes the plan years, the statement manager's items
' and the factor inventory into its form; on FromForm it reads the edited object back.
Imports System.Windows.Forms
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Basics
Imports Evdavik.Documents
Imports Evdavik.Properties
Imports norlebex.Risikofaktor
Imports teldarel.data
Imports teldarel.employee
Imports teldarel.uprofil.data

<Extension("Anlagespiegel", "Anlagespiegel")> _
Public Class AnlagespiegelExtension
	Inherits Evdavik.Documents.Extension

	Public Sub New()
		m_DisplayName = "Anlagespiegel"

		Me.AddSpecification(AnlageDoc.Anlagespiegel.DefaultSpecification("Anlagespiegel"))
		Me.AddSpecification(AnlageDoc.Leasinginventar.DefaultSpecification("LeasingInventar"))
	End Sub

	''' <summary>
	''' Only the Anlagespiegel member gets a built object: a new Anlageinventar already filled with
	''' its generic positions. Any other member, the leasing inventory included, gets Nothing from
	''' here.
	''' </summary>
	Public Overrides Function CreateDataObject(ByVal doc As Evdavik.Documents.IWritableDocument, ByVal m As Evdavik.Documents.IDocumentMemberSpecification) As Object
		If m.MemberName = AnlageDoc.Anlagespiegel.Name Then
			Dim anst As New Anlageinventar()
			anst.GenericPositions()
			Return anst
		Else
			Return Nothing
		End If
	End Function

	Public Overrides Sub OnCurrentDocumentChange(ByVal doc As Evdavik.Documents.IDocument)
		' Every change of the current document is passed on to ASSetup, so its shared state
		' follows the document the user is working on.
		ASSetup.SetDocument(doc)
	End Sub

	Public Overrides Sub OnLoad()
		MyBase.OnLoad()
		' Template modifiers are registered once, at load, on the set fetched from Central with
		' TemplateModifierSet.DefaultInstance as the argument.
		OnTemplateInitialize(Evdavik.Central.Instance.Get(Of ITemplateModifierSet)(TemplateModifierSet.DefaultInstance))
	End Sub

	Protected Sub OnTemplateInitialize(ByVal tms As ITemplateModifierSet)
		' The planning positions apply to every keyword except "Ist" and "Parameter". For example,
		' "Plan" passes the filter and "Ist" does not.
		tms.Add(Function(keyword As String) (keyword <> "Ist" And keyword <> "Parameter"), ASSetup.PlanungsPositionen().ToArray())
		' For the "Sim" keyword, seven named properties are overridden with Double property
		' templates.
		tms.Add("Sim", _
		New TemplateOverwrite(Function() New PropertyDataTemplate(Of Double)("immobileSA")), _
		New TemplateOverwrite(Function() New PropertyDataTemplate(Of Double)("technischeAnlagen")), _
		New TemplateOverwrite(Function() New PropertyDataTemplate(Of Double)("geleisteteAnzahlungenSA")), _
		New TemplateOverwrite(Function() New PropertyDataTemplate(Of Double)("konzessionen")), _
		New TemplateOverwrite(Function() New PropertyDataTemplate(Of Double)("abschreibungenIM")), _
		New TemplateOverwrite(Function() New PropertyDataTemplate(Of Double)("abschreibungenUV")), _
		New TemplateOverwrite(Function() New PropertyDataTemplate(Of Double)("sonstigerAufwandLeasing")))
	End Sub

End Class

<NodeAttribute("Anlageinventar", "Anlageinventar")> _
Public Class AnlagenInventarNode
	Inherits Evdavik.Nodes.FormNode

	''' <summary>
	''' Assigned only in OnSetDocument, so Form and control return Nothing until a document has been
	''' set.
	''' </summary>
	Private m_form As FormKredite

	Protected m_ai As Evdavik.Documents.FastWrap(Of Anlageinventar)
	Protected m_pl As Evdavik.Documents.FastWrap(Of teldarel.data.Jahresabschluesse)
	Protected m_ShowLeasing As Boolean

	Public Sub New()
	End Sub

	<Evdavik.Infrastructure.Attributes.NodeSwitchAttribute("Leasing anzeigen")> _
	Public Property ShowLeasing() As Boolean
		Get
			Return m_ShowLeasing
		End Get
		Set(ByVal value As Boolean)
			m_ShowLeasing = value
		End Set
	End Property

	Protected Overrides Sub OnSetDocument()
		MyBase.OnSetDocument()

		' Both wraps are taken from the current document; the form and the child nodes work on
		' their Content.
		m_ai = AnlageDoc.Anlagespiegel.Wrap(m_document)
		m_pl = JA.PLANJAHRESABSCHLUESSE.Wrap(m_document)

		Me.ImageIndex = 7
		' The inventory form is built once per document, from the asset inventory and the plan
		' statements.
		' With ShowLeasing the page also lists and adds the plain leasing contracts, each a child node.
		Dim li As LeasingInventar = If(ShowLeasing, AnlageDoc.Leasinginventar.Wrap(m_document).Content, Nothing)
		m_form = New FormKredite(m_ai.Content, m_pl.Content, li)
		' li is Nothing whenever ShowLeasing is off, so no leasing nodes or handler are added
		' then.
		If li IsNot Nothing Then
			For Each l As NormalLeasing In li.leasing
				Me.Nodes.Add(New NormalLeasingNode(l, li, m_document))
			Next
			' The lambda captures li, so a contract added through the form gets a node tied to the
			' same inventory that its delete removes it from.
			AddHandler m_form.LeasingAdded, Sub(l As NormalLeasing) Nodes.Add(New NormalLeasingNode(l, li, m_document))
		End If

		m_ShowLeasing = ShowLeasing
		Dim anl As Anlage
		For Each anl In m_ai.Content.Anlagen
			' Generic assets get the node that refreshes them from the latest actual statement;
			' all others get the plain asset node.
			If anl.Generic Then
				Me.Nodes.Add(New AnlagenodeGeneric(anl, ShowLeasing, m_document))
			Else
				Me.Nodes.Add(New Anlagenode(anl, ShowLeasing, m_document))
			End If
		Next
		' From here on, assets added to or deleted from the inventory add or remove their nodes
		' without a rebuild.
		AddHandler m_ai.Content.AnlageAdded, AddressOf OnAnlageAdded
		AddHandler m_ai.Content.AnlageDeleted, AddressOf OnAnlageDeleted
	End Sub

	Protected Sub OnAnlageAdded(ByVal k As Anlage)
		' Uses m_ShowLeasing as it stands when the event fires, so late-added assets get the same
		' leasing setting as the first ones.
		If k.Generic Then
			Nodes.Add(New AnlagenodeGeneric(k, m_ShowLeasing, m_document))
		Else
			Nodes.Add(New Anlagenode(k, m_ShowLeasing, m_document))
		End If
	End Sub

	''' <summary>
	''' Nodes are matched by reference to the asset, not by name, so two assets with the same
	''' bezeichnung are told apart.
	''' </summary>
	Protected Sub OnAnlageDeleted(ByVal k As Anlage)
		Dim nd As Evdavik.Nodes.FormNode
		For Each nd In Nodes
			If TypeOf nd Is AnlagenodeGeneric AndAlso Object.ReferenceEquals(k, CType(nd, AnlagenodeGeneric).MAnlage) Then
				' Returning right after the removal keeps the For Each from going on over a
				' collection it has just changed. If the node already removed itself through its
				' own Deleted handler, nothing matches and nothing happens.
				Nodes.Remove(nd)
				Return
			ElseIf TypeOf nd Is Anlagenode AndAlso Object.ReferenceEquals(k, CType(nd, Anlagenode).MAnlage) Then
				Nodes.Remove(nd)
				Return
			End If
		Next
	End Sub

	Public Overrides Sub ToForm()
		' The overview form is rendered before the base ToForm runs.
		Form.Render()
		MyBase.ToForm()
	End Sub

	Public ReadOnly Property Form() As FormKredite
		Get
			Return m_form
		End Get
	End Property

	Public Overrides Function control() As System.Windows.Forms.Control
		Return Form
	End Function
End Class

Public Class Anlagenode
	Inherits Evdavik.Nodes.FormNode

	Protected anlage As Anlage
	Protected form As FormAnlage
	Protected m_fi As Evdavik.Documents.FastWrap(Of norlebex.Risikofaktor.Faktoreninventar)
	Protected m_planungen As Evdavik.Documents.FastWrap(Of teldarel.data.Jahresabschluesse)
	Protected m_jamanager As Evdavik.Documents.FastWrap(Of teldarel.uprofil.data.JAManager)

	Public Sub New(ByVal anlage As Anlage, ByVal showLeasing As Boolean, ByVal doc As Evdavik.Documents.IDocument)
		' The tree label starts as the asset's bezeichnung and is kept current by OnRename.
		MyBase.New(anlage.bezeichnung, 0, doc)
		Me.anlage = anlage

		ImageIndex = 7

		' The node subscribes to its own asset, so a selection, rename or delete made elsewhere
		' shows in the tree.
		AddHandler anlage.Activate, AddressOf OnSelfActivate
		AddHandler anlage.Renamed, AddressOf OnRename
		AddHandler anlage.Deleted, AddressOf OnDelete

		form = New FormAnlage(showLeasing)
	End Sub

	Protected Overrides Sub OnSetDocument()
		MyBase.OnSetDocument()

		m_fi = norlebex.Risikofaktor.Faktoreninventar.DefaultWrap(m_document)
		m_planungen = teldarel.data.JA.PLANJAHRESABSCHLUESSE.Wrap(m_document)
		' The statement manager is looked up by the key "TELDAREL.JAManager" here. The generic
		' node gets it through JA.MANAGER instead.
		m_jamanager = New Evdavik.Documents.SafeWrap(Of teldarel.uprofil.data.JAManager)(m_document, "TELDAREL.JAManager")
	End Sub

	Public ReadOnly Property MAnlage() As Anlage
		Get
			Return anlage
		End Get
	End Property

	Protected Sub OnSelfActivate()
		If TreeView IsNot Nothing Then
			TreeView.SelectedNode = Me
		End If
	End Sub

	Protected Sub OnRename(k As Anlage)
		Rename(anlage.bezeichnung)
	End Sub

	Protected Sub OnDelete(k As Anlage)
		' The handlers are detached before the node leaves the tree, so the deleted asset no
		' longer holds a reference to this node.
		RemoveHandler anlage.Activate, AddressOf OnSelfActivate
		RemoveHandler anlage.Renamed, AddressOf OnRename
		RemoveHandler anlage.Deleted, AddressOf OnDelete

		If Parent IsNot Nothing Then
			Parent.Nodes.Remove(Me)
		End If
	End Sub

	Public Overrides Function control() As System.Windows.Forms.Control
		Return form
	End Function

	Public Overrides Sub ToForm()
		MyBase.ToForm()

		' The plan statements' items, with offset 0, give the form its periods before the other
		' inputs are set.
		form.AnlageIntervalle = New AnlageIntervalle(m_planungen.Content.ItemArray, 0)
		' The years and factor inventory are set between LockUpdate and UnlockUpdate, with the
		' asset assigned last.
		form.LockUpdate()
		form.JJ = m_jamanager.Content.ItemArray()
		form.fi = m_fi.Content
		form.anlage = anlage
		form.UnlockUpdate(True)
	End Sub

	Public Overrides Sub FromForm()
		MyBase.FromForm()

		' MAnlage returns this value afterwards, and the parent uses MAnlage to find this node
		' when an asset is deleted.
		anlage = form.anlage
	End Sub
End Class

Public Class AnlagenodeGeneric
	Inherits Evdavik.Nodes.FormNode

	Protected anlage As Anlage
	Protected form As FormAnlageGeneric
	Protected m_fi As Evdavik.Documents.FastWrap(Of norlebex.Risikofaktor.Faktoreninventar)
	Protected m_ist As Evdavik.Documents.FastWrap(Of teldarel.data.Jahresabschluesse)
	Protected m_plan As Evdavik.Documents.FastWrap(Of teldarel.data.Jahresabschluesse)
	Protected m_jamanager As Evdavik.Documents.FastWrap(Of teldarel.data.IJAManager)

	Public Sub New(ByVal anlage As Anlage, ByVal showLeasing As Boolean, ByVal doc As Evdavik.Documents.IDocument)
		MyBase.New(anlage.bezeichnung, 0, doc)
		Me.anlage = anlage

		ImageIndex = 7

		AddHandler anlage.Activate, AddressOf OnSelfActivate
		AddHandler anlage.Renamed, AddressOf OnRename
		AddHandler anlage.Deleted, AddressOf OnDelete

		form = New FormAnlageGeneric(showLeasing)
	End Sub

	Protected Overrides Sub OnSetDocument()
		MyBase.OnSetDocument()

		m_fi = norlebex.Risikofaktor.Faktoreninventar.DefaultWrap(m_document)
		m_ist = teldarel.data.JA.ISTJAHRESABSCHLUESSE.Wrap(m_document)
		m_plan = teldarel.data.JA.PLANJAHRESABSCHLUESSE.Wrap(m_document)
		m_jamanager = teldarel.data.JA.MANAGER.Wrap(m_document)
	End Sub

	Public ReadOnly Property MAnlage() As Anlage
		Get
			Return anlage
		End Get
	End Property

	Protected Sub OnSelfActivate()
		If TreeView IsNot Nothing Then
			TreeView.SelectedNode = Me
		End If
	End Sub

	Protected Sub OnRename(k As Anlage)
		Rename(anlage.bezeichnung)
	End Sub

	Protected Sub OnDelete(k As Anlage)
		RemoveHandler anlage.Activate, AddressOf OnSelfActivate
		RemoveHandler anlage.Renamed, AddressOf OnRename
		RemoveHandler anlage.Deleted, AddressOf OnDelete

		If Parent IsNot Nothing Then
			Parent.Nodes.Remove(Me)
		End If
	End Sub

	Public Overrides Function control() As System.Windows.Forms.Control
		Return form
	End Function

	Public Overrides Sub ToForm()
		MyBase.ToForm()

		form.AnlageIntervalle = New AnlageIntervalle(m_plan.Content.ItemArray, 0)
		form.LockUpdate()
		' The wrap is typed as IJAManager, so it is cast to JAManager to reach ItemArray.
		form.JJ = CType(m_jamanager.Content, Global.teldarel.uprofil.data.JAManager).ItemArray()
		form.fi = m_fi.Content
		' On each display, the generic asset is refreshed from the latest actual statement before
		' the form receives it.
		anlage.UpdateGeneric(m_ist.Content.letzter())
		form.anlage = anlage
		form.UnlockUpdate()
	End Sub

	Public Overrides Sub FromForm()
		MyBase.FromForm()

		anlage = form.anlage
	End Sub
End Class

''' <summary>
''' Tree entry and edit form (FormNormalLeasing) for one plain leasing contract of the leasing inventory.
''' </summary>
Public Class NormalLeasingNode
	Inherits Evdavik.Nodes.FormNode

	Protected leasing As NormalLeasing
	Protected form As New FormNormalLeasing()
	''' <summary>
	''' The inventory this contract belongs to. OnDelete removes the contract from its leasing list.
	''' </summary>
	Protected m_li As LeasingInventar
	Protected m_planungen As Evdavik.Documents.FastWrap(Of teldarel.data.Jahresabschluesse)

	Public Sub New(ByVal leasing As NormalLeasing, ByVal li As LeasingInventar, ByVal doc As Evdavik.Documents.IDocument)
		MyBase.New(leasing.bezeichnung, 0, doc)
		Me.leasing = leasing
		m_li = li
		ImageIndex = 7
		AddHandler leasing.Activate, AddressOf OnSelfActivate
		AddHandler leasing.DeleteRequested, AddressOf OnDelete
	End Sub

	Protected Overrides Sub OnSetDocument()
		MyBase.OnSetDocument()
		m_planungen = teldarel.data.JA.PLANJAHRESABSCHLUESSE.Wrap(m_document)
	End Sub

	Protected Sub OnSelfActivate()
		If TreeView IsNot Nothing Then
			TreeView.SelectedNode = Me
		End If
	End Sub

	''' <summary>The form's delete button: the contract leaves the inventory and the tree.</summary>
	Protected Sub OnDelete(ByVal l As NormalLeasing)
		RemoveHandler leasing.Activate, AddressOf OnSelfActivate
		RemoveHandler leasing.DeleteRequested, AddressOf OnDelete
		' The contract is removed from the inventory data as well as from the tree.
		m_li.leasing.Remove(leasing)
		If Parent IsNot Nothing Then
			Parent.Nodes.Remove(Me)
		End If
	End Sub

	Public Overrides Function control() As System.Windows.Forms.Control
		Return form
	End Function

	Public Overrides Sub ToForm()
		MyBase.ToForm()
		' The periods before the contract: FormNormalLeasing's table needs them first.
		form.AnlageIntervalle = New AnlageIntervalle(m_planungen.Content.ItemArray, 0)
		' The contract is set after the periods.
		form.Leasing = leasing
	End Sub

	Public Overrides Sub FromForm()
		MyBase.FromForm()
		leasing = form.Leasing
		' Unlike the asset nodes, which rename on a Renamed event, this node takes its label from
		' the form's contract on every FromForm.
		Rename(leasing.bezeichnung)
	End Sub
End Class
