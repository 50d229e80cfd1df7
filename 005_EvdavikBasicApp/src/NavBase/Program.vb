' Hosts a navigation-style Windows Forms application on top of the Evdavik framework. The shared
' constructor sets up the service keys and registers factories with Central, and the instance
' constructor then registers this object and binds commands to the print manager, export and copy
' handlers. Init runs the overridable start-up hooks in a fixed order, and Run keeps re-entering
' the message loop after exceptions. Assigning MW attaches the main window and subscribes to node,
' selection and document events. From then on, a document change rebuilds the tree, and each
' navigation step updates the heading, the command states and the shown form.
Imports Evdavik.BasicApp
Imports Evdavik
Imports Evdavik.Nodes
Imports Evdavik.Elements.Table
Imports Evdavik.GlobalRes
Imports Evdavik.BaseData
Imports Evdavik.Render
Imports Evdavik.Infrastructure.Attributes

Namespace Global.NavBase
	Public Class Program
		Implements IMainWindow
		''' <summary>
		''' EndSplash hides, disposes and clears this form, so it can be called any number of times
		''' once the splash is gone.
		''' </summary>
		Protected splash As Form
		<ExternalSwitch("Application Update Code", Category:="Application")> _
		Public Shared Updatecode As String
		<ExternalSwitch("Online Update", Category:="Application")> _
		Public Shared OnlineUpdate As Boolean
		<ExternalSwitch("Online Lizenzprüfung", Category:="Application")> _
		Public Shared OnlineLicense As Boolean
		Private Shared m_AppName As String
		''' <summary>
		''' The setter also copies the value into Evdavik.Message.ApplicationName, so only
		''' assignments through the property keep both names in step; writing m_AppName directly
		''' would not.
		''' </summary>
		<ExternalSwitch("Application Name", Native:=True, ExplicitFullName:="Evdavik.BasicApp.BaseMainWindow.AppName")>
		Public Shared Property AppName() As String
			Get
				Return m_AppName
			End Get
			Set(ByVal value As String)
				m_AppName = value
				Evdavik.Message.ApplicationName = value
			End Set
		End Property
		Private Shared _DefaultExtension As String
		''' <summary>
		''' UpdateWindowCaption compares against the DocumentHandler's DefaultExtension, not against
		''' this shared property.
		''' </summary>
		<ExternalSwitch("Dateinamenserweiterung '.txt'", ExplicitFullName:="Evdavik.BasicApp.BaseMainWindow.DefaultExtension")>
		Public Shared Property DefaultExtension() As String
			Get
				Return _DefaultExtension
			End Get
			Set(ByVal value As String)
				_DefaultExtension = value
			End Set
		End Property
		Private Shared _DefaultFilename As String
		<ExternalSwitch("Name für neue Datei", Native:=True, ExplicitFullName:="Evdavik.BasicApp.BaseMainWindow.DefaultFilename")>
		Public Shared Property DefaultFilename() As String
			Get
				Return _DefaultFilename
			End Get
			Set(ByVal value As String)
				_DefaultFilename = value
			End Set
		End Property
		''' <summary>
		''' The keys are assigned from plain strings before any registration. The SetInformation
		''' calls below read CommandsKey, PrintManagerKey, NavigatorKey and OptionsPageManagerKey,
		''' so they would get Nothing if these assignments came later.
		''' </summary>
		Shared Sub New()
			ProgramKey = "Program"
			OptionsPageManagerKey = "OptionspageManager"
			DocumentHandlerKey = "DocumentHandler"
			DocumentStreamerKey = "DocumentStreamer"
			CommandsKey = "Commands"
			PrintManagerKey = "PrintManager"
			NavigatorKey = "Navigator"
			CurrentNodeKey = "CurrentNode"
			' Each registration hands Central a factory lambda rather than an object, so none of
			' these services are constructed in this constructor itself.
			Central.Instance.SetInformation(New Intern.StandaloneServiceInformation(Of Evdavik.Documents.IDocumentInformation)(
			Evdavik.Documents.Only.CurrentDocumentInformation,
			Function() As Evdavik.Documents.IDocumentInformation
				Return New BasicApp.CurrentDocument
			End Function))

			Central.Instance.SetInformation(New Intern.StandaloneServiceInformation(Of Commands.CommandAgent)(
			CommandsKey,
			Function() As Commands.CommandAgent
				Return New Commands.CommandAgent
			End Function))
			Central.Instance.SetInformation(New Intern.StandaloneServiceInformation(Of BasicApp.PrintManager)(
			PrintManagerKey,
			Function() As BasicApp.PrintManager
				Return New BasicApp.PrintManager
			End Function))
			Central.Instance.SetInformation(New Intern.StandaloneServiceInformation(Of Commands.FavHistNav.NavigationGovernor)(
				NavigatorKey,
				Function() As Commands.FavHistNav.NavigationGovernor
					Return New Commands.FavHistNav.NavigationGovernor
				End Function))
			Central.Instance.SetInformation(New Intern.StandaloneServiceInformation(Of BasicApp.OptionsPageManager)(
			OptionsPageManagerKey,
			Function() As BasicApp.OptionsPageManager
				Return New BasicApp.OptionsPageManager
			End Function))
			' Registrations the framework needs that no other start-up code makes (as in the C# copy of
			' this class in 064_Evdavik): settings register, environment and a translator.
			Central.Instance.SetInformation(New Intern.StandaloneServiceInformation(Of ISettingsRegister)(GlobalRes.My.SettingsRegister, Function() New GlobalRes.My()))
			Central.Instance.SetInformation(New Intern.StandaloneServiceInformation(Of Framework.Environment.IAppEnvironment)(Framework.Environment.Only.AppEnvironmentKey,
				Function() New Framework.Environment.AppEnvironment With {.ExecutablePath = Application.ExecutablePath, .ProductVersion = Application.ProductVersion, .CurrentCulture = Application.CurrentCulture}))
			Central.Instance.SetInformation(New Intern.StandaloneServiceInformation(Of ILocalizeString)(Sole.Translator, Function() New GlobalRes.DesignTimeStrings()))
		End Sub
		''' <summary>
		''' Typed keys let Central.Instance.Get return the service type without a cast.
		''' DocumentHandlerKey, DocumentStreamerKey and CurrentNodeKey get no registration here, and
		''' ProgramKey is filled by the instance constructor.
		''' </summary>
		Public Shared ProgramKey As CentralKey(Of Program)
		Public Shared OptionsPageManagerKey As CentralKey(Of OptionsPageManager)
		Public Shared DocumentHandlerKey As CentralKey(Of DocumentHandler)
		Public Shared DocumentStreamerKey As CentralKey(Of DocumentStreamer)
		Public Shared CommandsKey As CentralKey(Of Commands.CommandAgent)
		Public Shared PrintManagerKey As CentralKey(Of BasicApp.PrintManager)
		Public Shared NavigatorKey As CentralKey(Of Commands.FavHistNav.NavigationGovernor)
		Public Shared CurrentNodeKey As CentralKey(Of FormNode)

		''' <summary>
		''' Me is stored under ProgramKey first, because the shared MainWindow, TreeView and other
		''' members reach this instance through that key. The Get calls below rely on the factories
		''' from the shared constructor.
		''' </summary>
		Public Sub New()
			Central.Instance.Set(ProgramKey, Me)
			AppName = Application.ProductName
			AddHandler Application.ApplicationExit, AddressOf OnExit
			Dim pm As BasicApp.PrintManager = Central.Instance.Get(PrintManagerKey)
			Dim ca As Commands.CommandAgent = Central.Instance.Get(CommandsKey)
			AddHandler ca.CommandException, AddressOf OnCommandException
			ca.SetCommand("FilePrint", AddressOf pm.CmdPrint)
			ca.SetCommand("FilePrintPreview", AddressOf pm.CmdPrintPreview)
			ca.SetCommand("FilePageSetup", AddressOf pm.CmdPageSetup)
			' The export object must exist before its methods are bound as the ExcelExport and
			' WordExport commands on the next lines.
			m_excel = New BasicApp.Export(Me)
			ca.SetCommand("ExcelExport", AddressOf m_excel.CmdExcelExport)
			ca.SetCommand("WordExport", AddressOf m_excel.CmdWordExport)
			ca.SetCommand("EditCopy", AddressOf CmdEditCopy)
			' When the navigator has no undo stack, neither navigation handler is attached, so
			' heading, details and commands are then not updated by navigation.
			Dim stack As HistNav.NavigatorStack = Central.Instance.Get(NavigatorKey).UndoStack
			If stack IsNot Nothing Then
				AddHandler stack.Modified, AddressOf OnStackModified
				AddHandler stack.BeforeModified, AddressOf OnBeforeStackModified
			End If
			m_help = New BasicApp.HelpManager
			' Reading helpfile here triggers its lazy lookup, so the path is resolved once during
			' construction.
			m_help.helpfile = Me.helpfile
			m_help.AddCommands(ca)
		End Sub

		Public Shared ReadOnly Property CurrentDocument() As Evdavik.Documents.IDocument
			Get
				Return CType(Central.Instance.Get(Evdavik.Documents.Only.CurrentDocumentInformation), Evdavik.Documents.IDocumentInformation).Document
			End Get
		End Property
		Public Shared ReadOnly Property CurrentDocumentInformation() As BasicApp.CurrentDocument
			Get
				' The cast holds because the shared constructor registers a factory that creates a
				' BasicApp.CurrentDocument under this key.
				Return CType(Central.Instance.Get(Evdavik.Documents.Only.CurrentDocumentInformation), BasicApp.CurrentDocument)
			End Get
		End Property
		''' <summary>
		''' Returns "unbenannt" when the current document has no file info; otherwise it returns the
		''' file name including its extension.
		''' </summary>
		Public Shared ReadOnly Property CurrentDocumentName() As String
			Get
				If CurrentDocumentInformation.CurrentFileInfo Is Nothing Then
					Return "unbenannt"
				Else
					Return CurrentDocumentInformation.CurrentFileInfo.Name
				End If
			End Get
		End Property
		Public Shared ReadOnly Property MainWindow() As Form
			Get
				' Only valid after a Program has been constructed and its MW assigned; before that
				' the window is Nothing.
				Return Central.Instance.Get(ProgramKey).MW
			End Get
		End Property

		''' <summary>
		''' StartWindow must run before SetDetails because it creates the details panel passed
		''' there. The assigned form must be a PagedFrameWindow, or the cast throws.
		''' </summary>
		Public Property MW() As Form
			Get
				Return m_mainwindow
			End Get
			Set(ByVal Value As Form)
				m_mainwindow = Value
				StartWindow()
				CType(m_mainwindow, PagedFrameWindow).SetDetails(navigationright, CType(details, Control))
				AddHandler Me.MW.Closing, AddressOf OnClosing
				AddHandler Me.MW.HelpRequested, AddressOf Help.OnTreeViewHelpRequested
			End Set
		End Property

		''' <summary>
		''' Mirrors RequestExit: with SaveOnExit the document is saved and closing proceeds;
		''' otherwise closing is cancelled when the document handler reports it cannot discard
		''' changes.
		''' </summary>
		Protected Sub OnClosing(ByVal sender As Object, ByVal args As System.ComponentModel.CancelEventArgs)
			Dim dh As BasicApp.DocumentHandler = Central.Instance.Get(DocumentHandlerKey)
			If dh.SaveOnExit Then
				dh.CmdFileSave()
			Else
				args.Cancel = Not dh.CanDiscard
			End If
		End Sub
		Public ReadOnly Property Treebuilder() As BasicApp.TreeBuilder
			Get
				Return m_treebuilder
			End Get
		End Property
		Private m_mainwindow As Form
		Public Overridable ReadOnly Property TreeView() As System.Windows.Forms.TreeView
			Get
				Return CType(MainWindow, PagedFrameWindow).TreeView1
			End Get
		End Property
		''' <summary>
		''' Counts the exceptions caught by Run across all restarts; nothing in this class resets
		''' it.
		''' </summary>
		Protected errorcount As Integer
		Protected m_treebuilder As BasicApp.TreeBuilder
		Protected m_help As BasicApp.HelpManager
		Public ReadOnly Property Help() As BasicApp.HelpManager
			Get
				Return m_help
			End Get
		End Property
		Public ReadOnly Property CurrentNode() As FormNode
			Get
				Return CType(Central.Instance.Get(NavigatorKey).Current, FormNode)
			End Get
		End Property
		Protected Shared NodeResolver As Evdavik.Nodes.NodeResolver
		Protected details As DetailPanel1
		''' <summary>
		''' Created lazily by CreateHeading; UpdateHeading and OnStackModified use it without a null
		''' check, so StartWindow must have run first.
		''' </summary>
		Private heading As forms.Heading

		Protected ExtraMenuItems As List(Of ToolStripMenuItem)

		Protected m_helpfile As String
		''' <summary>
		''' Nesting depth of BeginWaitCursor calls that have not yet been matched by EndWaitCursor.
		''' </summary>
		Private m_wait As Integer

		''' <summary>
		''' Init reports progress through this hook with fractions from 0.1 to 0.7; the base version
		''' ignores them.
		''' </summary>
		Public Overridable Sub StartupStep(ByVal percent As Double, ByVal name As String)
		End Sub

		''' <summary>
		''' Combines the requested module assemblies with every non-dynamic assembly already in the
		''' AppDomain. The loader loads the list relative to the executable's folder, and its loader
		''' service is then registered. Nothing is loaded or registered when modules is Nothing.
		''' </summary>
		Public Shared Sub LoadModules(ByVal modules As IEnumerable(Of AppModule))
			If (modules IsNot Nothing) Then
				Dim loader = New AppBuilder.Facility.YModuleLoader()
				Dim modlist As List(Of AssName) = New List(Of AssName)()
				For Each module_ As AppModule In modules
					modlist.Add(New AssName(New System.Reflection.AssemblyName(module_.assemblyname)))
				Next
				For Each loadedass As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies().Where(Function(ass) Not ass.IsDynamic())
					modlist.Add(New AssName(loadedass))
				Next
				CType(loader, ModuleLoader).Load(modlist.ToArray(), System.IO.Path.GetDirectoryName(Application.ExecutablePath))
				Central.Instance.SetInformation(loader.GetLoaderService())
			End If
		End Sub

		''' <summary>
		''' Switches are matched by name against the switches of the loaded modules; names with no
		''' match are skipped silently. Nothing happens unless Central yields a YLoadedModules
		''' object for AppSetup.LoadedModules.
		''' </summary>
		Public Shared Sub LoadSwitches(ByVal switches As IEnumerable(Of AppSwitch))
			If switches IsNot Nothing Then
				Dim loadedmodules = TryCast(Central.Instance.Get(AppSetup.LoadedModules), AppBuilder.Facility.YLoadedModules)
				If loadedmodules IsNot Nothing Then
					Dim info = loadedmodules.GetSwitches()
					For Each switch As AppSwitch In switches
						Dim appinfo As AppBuilder.Facility.FacilitySwitch
						If info.TryGetValue(switch.Name, appinfo) Then
							switch.Apply(appinfo.member)
						End If
					Next
				End If
			End If
		End Sub

		Public Shared Sub LoadAppSetup(ByVal setup As AppSetup)
			' Modules are loaded before switches are applied, since LoadSwitches looks the
			' switches up in the loaded-module information.
			LoadModules(setup.Modules)
			LoadSwitches(setup.Switches)
		End Sub

		''' <summary>
		''' The hooks run in this fixed order, and CheckFinalConfig runs only after all of them. An
		''' SException stops the sequence and sets abort for the caller to check. Any other
		''' exception is reported, also stops the remaining steps, and leaves abort False.
		''' </summary>
		Public Overridable Sub Init()
			Try
				Evdavik.ErrorHandler.Stacktrace = False
				IniReg()
				startup()
				InitColors()
				StartupStep(0.1, "Catalog")
				InitKatalog()
				StartupStep(0.15, "Language Options")
				InitCulture()
				startsplash()
				StartupStep(0.2, "Manager")
				InitManager()
				StartupStep(0.3, "Document")
				InitDocument(BaseData.Documents.Template)
				StartupStep(0.4, "Option Pages")
				InitOptionsPages()
				StartupStep(0.6, "Modules")
				InitModules()
				StartupStep(0.7, "Versions")
				InitVersion()
				BaseData.Documents.Template.CheckFinalConfig()
			Catch stopped As SException
				abort = True
			Catch ex As Exception
				Central.Instance.Get(Sole.ErrorHandler).ReportError(ex)
			End Try
		End Sub
		Public Overridable Sub startup()
		End Sub
		Public Overridable Sub InitManager()
		End Sub
		Public Overridable Sub [startsplash]()
		End Sub
		Public Overridable Sub InitVersion()
		End Sub
		Public Overridable Sub InitModules()
		End Sub
		Public Overridable Sub InitCulture()
		End Sub
		''' <summary>
		''' These are shared static settings, so they change the look of every control, table and
		''' chart in the process, not just this window's.
		''' </summary>
		Public Overridable Sub InitColors()
			BaseCtrl.BaseControl.FromColor = Color.AliceBlue
			BaseCtrl.BaseControl.ToColor = Color.LightSkyBlue
			TableView.DefaultEmptyBackground = Brushes.LemonChiffon
			TableStyles.Regular.fontsize = 8.25F
			TableStyles.Regular.bold = False
			TableStyles.Regular.TopPadding = 2
			TableStyles.Regular.BottomPadding = 2
			TableStyles.Title.fontsize = 10
			TableStyles.Regular.align = ContentAlignment.MiddleRight
			ChartRenderInfo.FromColor = Color.Beige
			ChartRenderInfo.ToColor = Color.LemonChiffon
			ChartRenderInfo.FrameColor = Color.Khaki
			BaseCtrl.BaseColors.ButtonBackgroundColor = Color.Lavender
			BaseCtrl.BaseColors.ButtonForegroundColor = Color.DarkBlue
		End Sub
		''' <summary>
		''' Each exception ends the message loop, closes the splash and is reported; the loop then
		''' calls Application.Run again. The first three errors restart without asking. From the
		''' fourth on, the user is asked each time, and answering NO ends Run while YES restarts.
		''' </summary>
		Public Overridable Sub Run(ByVal mainwindow As Form)
			Dim success As Boolean
			Do While Not success
				Try
					Application.Run(mainwindow)
					success = True
				Catch e As Exception
					EndSplash()
					Central.Instance.Get(Sole.ErrorHandler).ReportError(e)
					errorcount += 1
					If errorcount > 3 Then
						success = (Central.Instance.Get(Sole.LocaleConsole).Question("MultipleErrors", ConsoleResult.YES_NO, ConsoleCategory.QUESTION) = ConsoleResult.NO)
					End If
				End Try
			Loop
		End Sub
		Public Overridable Sub IniReg()
		End Sub
		Public Overridable Sub InitKatalog()
		End Sub
		Public Overridable Sub InitDocument(ByVal doc As Evdavik.Documents.DocTemplate)
		End Sub

		Public Overridable Sub HideSplash() Implements IMainWindow.HideSplash
			EndSplash()
		End Sub

		Public Sub OnMainWindowLoad(ByVal sender As Object, ByVal e As EventArgs)
			EndSplash()
			m_mainwindow.Activate()
		End Sub

		Public Overridable Sub EndSplash()
			If Not IsNothing(splash) Then
				splash.Hide()
				splash.Dispose()
				splash = Nothing
			End If
		End Sub

		''' <summary>
		''' Only the outermost Begin sets the wait cursor. For example, Begin, Begin, End leaves
		''' m_wait at 1 and the cursor still waiting, and the next End restores the default.
		''' </summary>
		Public Sub BeginWaitCursor() Implements IMainWindow.BeginWaitCursor
			m_wait += 1
			If m_wait = 1 Then
				MainWindow.Cursor = Cursors.WaitCursor
			End If
		End Sub
		Public Sub EndWaitCursor() Implements IMainWindow.EndWaitCursor
			' Extra End calls at zero are ignored, so the count never goes negative.
			If m_wait > 0 Then
				m_wait -= 1
				If m_wait = 0 Then
					MainWindow.Cursor = Cursors.Default
				End If
			End If
		End Sub

		''' <summary>
		''' Prefers a language-specific sibling of the file. For example, with UI culture de-DE,
		''' "help.chm" is first looked for as "help.de.chm" in the same folder; if that is missing,
		''' the requested path is returned unchanged.
		''' </summary>
		Protected Overridable Function NativeFile(ByVal requestedfile As String) As IO.FileInfo
			Dim culturefile As IO.FileInfo = OtherCultureFile(requestedfile, System.Threading.Thread.CurrentThread.CurrentUICulture)
			If culturefile.Exists Then
				Return culturefile
			Else
				Return New IO.FileInfo(requestedfile)
			End If
		End Function

		Protected Overridable Function OtherCultureFile(ByVal requestedfile As String, ByVal culture As Globalization.CultureInfo) As IO.FileInfo
			Return New IO.FileInfo(IO.Path.Combine(
								  IO.Path.GetDirectoryName(requestedfile),
								  IO.Path.GetFileNameWithoutExtension(requestedfile) + "." + culture.TwoLetterISOLanguageName.ToLower() + IO.Path.GetExtension(requestedfile)))
		End Function

		''' <summary>
		''' The result is cached in m_helpfile. An empty string means no help file was configured or
		''' found; because it is not Nothing, the lookup is never retried.
		''' </summary>
		Public Overridable ReadOnly Property helpfile() As String
			Get
				If m_helpfile Is Nothing Then
					m_helpfile = configfile.filename(New SettingsKey(Of String)("helpfile"))
					If m_helpfile Is Nothing Then
						m_helpfile = ""
					Else
						Dim hfile As IO.FileInfo = NativeFile(m_helpfile)
						If hfile.Exists() Then
							m_helpfile = hfile.FullName()
						Else
							m_helpfile = ""
						End If
					End If
				End If
				Return m_helpfile
			End Get
		End Property

		''' <summary>
		''' All exceptions are swallowed so that saving settings or document handling cannot
		''' interrupt the application exit.
		''' </summary>
		Public Overridable Sub OnExit(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim dh As BasicApp.DocumentHandler = Central.Instance.Get(DocumentHandlerKey)
				If dh IsNot Nothing Then dh.OnExit()
				Dim settings As System.Configuration.ApplicationSettingsBase = Evdavik.GlobalRes.My.ApplicationSettings
				If settings IsNot Nothing Then settings.Save()
			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Set by Init when start-up is stopped by an SException.
		''' </summary>
		Public abort As Boolean = False
		Private m_excel As BasicApp.Export

		Public Sub CmdRequestExit()
			RequestExit()
		End Sub

		''' <summary>
		''' Returns False only when the document is not saved on exit and cannot be discarded.
		''' Otherwise it saves the window settings, asks the application to exit and returns True.
		''' </summary>
		Public Overridable Function RequestExit() As Boolean
			Dim dh As BasicApp.DocumentHandler = Central.Instance.Get(Program.DocumentHandlerKey)
			If dh IsNot Nothing Then
				If dh.SaveOnExit Then
					dh.CmdFileSave()
				ElseIf Not dh.CanDiscard Then
					Return False
				End If
			End If
			CType(MainWindow, PagedFrameWindow).SaveSettings()
			Application.Exit()
			Return True
		End Function

		''' <summary>
		''' Every item is kept in ExtraMenuItems. Only items with a command get that command as Tag
		''' and Name and are added to the matching command of the command agent.
		''' </summary>
		Protected Function CreateMenuItem(ByVal command As String, ByVal label As String) As ToolStripMenuItem
			If ExtraMenuItems Is Nothing Then
				ExtraMenuItems = New List(Of ToolStripMenuItem)
			End If
			Dim item = New ToolStripMenuItem(label)
			If Not String.IsNullOrEmpty(command) Then
				item.Tag = command
				item.Name = command
				Central.Instance.Get(Program.CommandsKey).Item(command).AddItem(item)
			End If

			ExtraMenuItems.Add(item)
			Return item
		End Function

		''' <summary>
		''' Every command exception is reported through the error handler and marked handled.
		''' </summary>
		Protected Sub OnCommandException(ByVal args As Commands.CommandAgent.CommandExceptionArgs)
			Central.Instance.Get(Sole.ErrorHandler).ReportError(args.ex)
			args.handled = True
		End Sub

		Public Sub CmdRefresh()
			If CurrentNode IsNot Nothing Then CurrentNode.Refresh()
		End Sub

		''' <summary>
		''' EndWaitCursor sits in Finally so the wait counter stays balanced even when copying
		''' fails. The clipboard is replaced only when the current node supplies a data object.
		''' </summary>
		Protected Sub CmdEditCopy()
			Try
				BeginWaitCursor()
				If CurrentNode IsNot Nothing Then
					Dim dob As DataObject = CurrentNode.GetCopyDataObject()
					If dob IsNot Nothing Then Clipboard.SetDataObject(dob)
				End If
			Catch ex As Exception
				Central.Instance.Get(Sole.ErrorHandler).ReportError(ex)
			Finally
				EndWaitCursor()
			End Try
		End Sub


		Protected Overridable Sub InitOptionsPages()
		End Sub

		Public Overridable Sub prepareprintdocument(ByVal pd As Evdavik.Render.HeadedPrintDocument)
		End Sub

		''' <summary>
		''' Subscribes to the shared node and selection events and to the current document's events.
		''' Calling CreateHeading here creates the heading that the details panel receives.
		''' </summary>
		Public Sub StartWindow()
			AddHandler FormNode.Renamed, AddressOf OnNodeRenamed
			AddHandler RenderedForm.SelectionChanged, AddressOf OnSelectionChanged
			AddHandler Program.CurrentDocumentInformation.DocumentInfoChanged, AddressOf UpdateWindowCaption
			AddHandler Program.CurrentDocumentInformation.DocumentChanged, AddressOf OnCurrentDocumentChanged
			details = New DetailPanel1(CreateHeading, Me)
		End Sub

		Public Overridable ReadOnly Property navigationright() As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' For example, with AppName "NavBase", a file "Data.nav" and a default extension of
		''' ".nav", the caption becomes "NavBase - Data". Any other extension is shown in full, and
		''' with no file the caption is just the application name.
		''' </summary>
		Protected Overridable Sub UpdateWindowCaption(ByVal sender As Evdavik.Documents.IDocumentInformation)
			Dim cdi As BasicApp.CurrentDocument = Central.Instance.Get(Evdavik.Documents.Only.CurrentDocumentInformation)
			If cdi.CurrentFileInfo Is Nothing Then
				Me.MainWindow.Text = Me.AppName
			Else
				Dim name = cdi.CurrentFileInfo.Name
				Dim dh As BasicApp.DocumentHandler = Central.Instance.Get(Program.DocumentHandlerKey)
				If cdi.CurrentFileInfo.Extension = dh.DefaultExtension Then
					name = IO.Path.GetFileNameWithoutExtension(name)
				End If
				Me.MainWindow.Text = (Me.AppName + " - " + name)
			End If
			UpdateWindowCaptionExtension()
		End Sub

		Protected Overridable Sub UpdateWindowCaptionExtension()
		End Sub

		Protected Sub CmdBearbeitenKopieren()
			Try
				BeginWaitCursor()
				If CurrentNode IsNot Nothing Then
					Dim dob As DataObject = CurrentNode.GetCopyDataObject()
					If dob IsNot Nothing Then Clipboard.SetDataObject(dob)
				End If
			Catch ex As Exception
				Central.Instance.Get(Sole.ErrorHandler).ReportError(ex)
			Finally
				EndWaitCursor()
			End Try
		End Sub

		''' <summary>
		''' Adds two tabs: a file-open page wired to the document handler's file handling and
		''' recent-file list, and a print header page filled from the "printing" settings.
		''' </summary>
		Public Overridable Sub OnAddOptions(ByVal tc As System.Windows.Forms.TabControl, ByVal form As Evdavik.Documents.IFormOptions)
			Dim dh As BasicApp.DocumentHandler = Central.Instance.Get(Program.DocumentHandlerKey)
			Dim fop As New BasicApp.FileOpenPage(form, False)
			fop.FHO = dh.FileHandling
			fop.RFL = dh.recentfiles
			tc.TabPages.Add(New BasicApp.TabbedControl(fop))
			Dim php As New BasicApp.PrintHeaderPage(CType(form, BasicApp.FormOptions))
			php.po = Central.Instance.Get(Evdavik.Sole.Settings).Get(Of Evdavik.Render.HeaderFooter)("printing")
			tc.TabPages.Add(New BasicApp.TabbedControl(php))
		End Sub

		''' <summary>
		''' A Nothing node leaves the command states unchanged. ExcelExport is enabled when a table
		''' is selected or the node contains tables, while WordExport is not touched here.
		''' </summary>
		Public Overridable Sub UpdateCommands(ByVal newnode As FormNode)
			If Not newnode Is Nothing Then
				With Central.Instance.Get(Program.CommandsKey)
					.Item("EditCopy").Enabled = newnode.Copyable
					.Item("ExcelExport").Enabled = newnode.IsTableSelected OrElse newnode.ContainsTables
				End With
			End If
		End Sub

		''' <summary>
		''' The navigator is cleared first, so no node from the previous tree stays reachable
		''' through history. If building fails, the error is only reported and the navigator stays
		''' empty.
		''' </summary>
		Public Sub DoBuildTree()
			Central.Instance.Get(Program.NavigatorKey).Clear()
			Try
				Treebuilder.BuildTree(TreeView, NodeResolver, Program.CurrentDocument)
				CType(m_mainwindow, PagedFrameWindow).NodeResolverUpdate()
				' The first root node (the navigator page, the initial navigation) is shown.
				If TreeView.Nodes.Count > 0 Then TreeView.SelectedNode = TreeView.Nodes(0)
			Catch ex As Exception
				Central.Instance.Get(Sole.ErrorHandler).ReportError(ex)
			End Try
		End Sub

		Protected Sub OnNodeRenamed(ByVal sender As FormNode)
			If sender Is CurrentNode Then UpdateHeading()
		End Sub

		Protected Sub OnSelectionChanged(ByVal sender As RenderedForm)
			UpdateCommands(CurrentNode)
		End Sub

		Protected Sub OnCurrentDocumentChanged(ByVal sender As BasicApp.CurrentDocument)
			DoBuildTree()
		End Sub

		''' <summary>
		''' Walks up from the current node, calling CanLeave on each node being left, and stops at
		''' the first ancestor the new node HasParent accepts. For example, going from C under B
		''' under A to D under A calls CanLeave on C and then B, and stops at A. Exceptions are
		''' reported, not rethrown.
		''' </summary>
		Protected Sub OnBeforeStackModified(ByVal sender As HistNav.NavigatorStack, ByVal newnode As HistNav.INavigateTarget)
			Dim cn As FormNode = CType(sender.Current, FormNode)
			Dim n As FormNode = CType(newnode, FormNode)
			Try
				While cn IsNot Nothing AndAlso Not n.HasParent(cn)
					cn.CanLeave()
					cn = CType(cn.Parent, FormNode)
				End While
			Catch ex As Exception
				Central.Instance.Get(Sole.ErrorHandler).ReportError(ex)
			End Try
		End Sub

		''' <summary>
		''' details.current is set even when the new target is Nothing. The heading and commands are
		''' updated before ToForm, so the form appears with a current heading, and on error the
		''' splash is hidden before the report.
		''' </summary>
		Protected Sub OnStackModified(ByVal sender As HistNav.NavigatorStack, ByVal newnode As HistNav.INavigateTarget)
			Try
				BeginWaitCursor()
				details.current = CType(newnode, FormNode)
				Dim fn As FormNode = CType(newnode, FormNode)
				If fn IsNot Nothing Then
					heading.Updateheading(CType(newnode, FormNode), Program.CurrentDocument)
					UpdateCommands(CType(newnode, FormNode))
					heading.apptitle = fn.AppTitle
					heading.HomeImage = fn.HomeImage
				End If
				If fn IsNot Nothing Then fn.ToForm()
			Catch ex As Exception
				HideSplash()
				Central.Instance.Get(Sole.ErrorHandler).ReportError(ex)
			Finally
				EndWaitCursor()
			End Try
		End Sub


		''' <summary>
		''' Creates the heading only once, and every later call returns that same instance.
		''' </summary>
		Protected Function CreateHeading() As Control
			If heading Is Nothing Then
				heading = New forms.Heading
				heading.BackgroundImage = BaseCtrl.BaseControl.DefaultBackgroundImage
			End If
			Return heading
		End Function

		''' <summary>
		''' Requires that StartWindow has run, since heading is only created there.
		''' </summary>
		Public Sub UpdateHeading()
			heading.Updateheading(CurrentNode, CurrentDocument)
		End Sub
	End Class
End Namespace
