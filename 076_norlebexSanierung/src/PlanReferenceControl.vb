' A Windows Forms user control shows a row of labeled fields (minimum, normal, maximum, expected
' value, risk, planned and uncertain measures) placed on the columns of a shared form layout. The
' layout reads minimum column widths through GetFormAlign, then positions the fields through
' SetFormAlign. SetReference picks a reference annual statement from a set, and OnCultureChanged
' reloads every caption from the translator.
Imports BaseGUI = Evdavik.BaseCtrl
Imports System.Drawing

Partial Public Class PlanReferenceControl
    Inherits System.Windows.Forms.UserControl
    Implements BaseGUI.IFormAlign, Evdavik.ICultureChanged

    Public Event Uebernehmen(ByVal j As teldarel.data.Jahresabschluss)
    Public Event ProzenteAendern(ByVal p As String)

    ''' <summary>
    ''' Wraps a statement so that a combo box, which shows each item's ToString, lists it by its
    ''' jahrgang.
    ''' </summary>
    Public Class ComboBoxItem
        Public j As teldarel.data.Jahresabschluss
        Public Overrides Function ToString() As String
            Return j.jahrgang
        End Function
        Public Sub New(ByVal j As teldarel.data.Jahresabschluss)
            Me.j = j
        End Sub
    End Class

    Public Sub New()
        Me.InitializeComponent()

        Evdavik.Basics.ResourceCulture.Handle(Me)

        ' Transparent support must be enabled first, or assigning Color.Transparent to BackColor
        ' throws an ArgumentException.
        Me.SetStyle(Windows.Forms.ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = Color.Transparent

        Me.Minimum.BackColor = BaseGUI.BaseColors.ContrastBackground
        Me.Normal.BackColor = BaseGUI.BaseColors.ContrastBackground
        Me.Maximum.BackColor = BaseGUI.BaseColors.ContrastBackground
        Me.Erwartungswert.BackColor = BaseGUI.BaseColors.ContrastBackground
        Me.Risiko.BackColor = BaseGUI.BaseColors.ContrastBackground
        Me.sicher.BackColor = BaseGUI.BaseColors.ContrastBackground
        Me.unsicher.BackColor = BaseGUI.BaseColors.ContrastBackground
    End Sub

    ''' <summary>
    ''' Matching never stops early, so the last non-destination entry whose bezeichnung equals
    ''' refjahr wins. With source {A "2020", B "2021", C "2021"}, destination A and refjahr "2021",
    ''' the result is C. An empty refjahr skips matching entirely.
    ''' </summary>
    Public Function SetReference(ByVal source As teldarel.data.Jahresabschluss(), ByRef refjahr As String, ByVal destination As teldarel.data.Jahresabschluss) As teldarel.data.Jahresabschluss
        Dim referenz As teldarel.data.Jahresabschluss = Nothing
        For Each j As teldarel.data.Jahresabschluss In source
            If j IsNot destination AndAlso refjahr <> "" Then
                If j.bezeichnung = refjahr Then
                    referenz = j
                End If
            End If
        Next

        ' If no other statement matches, fall back to the last entry in source other than
        ' destination and write its bezeichnung back through the ByRef refjahr. A source without
        ' such an entry returns Nothing and leaves refjahr unchanged.
        If referenz Is Nothing AndAlso source.Any(Function(j) j IsNot destination) Then
            referenz = source.Last(Function(j) j IsNot destination)
            refjahr = referenz.bezeichnung
        End If

        Return referenz
    End Function

    ''' <summary>
    ''' Sets minimum inner widths: 86 for columns 2, 6 and 7, and 80 for columns 3 to 5. Column 1
    ''' gets no minimum.
    ''' </summary>
    Public Sub GetFormAlign(ByVal pfl As BaseGUI.FormAlignLayout) Implements BaseGUI.IFormAlign.GetFormAlign
        pfl(2).InnerMinimum(86)

        pfl(3).InnerMinimum(80)
        pfl(4).InnerMinimum(80)
        pfl(5).InnerMinimum(80)

        pfl(6).InnerMinimum(86)
        pfl(7).InnerMinimum(86)

    End Sub
    Public Sub SetFormAlign(ByVal pfl As BaseGUI.FormAlignLayout) Implements BaseGUI.IFormAlign.SetFormAlign

        ' sicher starts 125 pixels into column 1 and keeps column 1's full inner width.
        sicher.Left = pfl(1).InnerLeft + 125
        sicher.Width = pfl(1).InnerWidth

        Dim dpanlegal As Integer = 0

        Minimum.Left = pfl(2).InnerLeft + dpanlegal
        Minimum.Width = pfl(2).InnerWidth

        Minimum.Left = pfl(3).InnerLeft + dpanlegal
        Minimum.Width = pfl(3).InnerWidth

        Normal.Left = pfl(4).InnerLeft + dpanlegal
        Normal.Width = pfl(4).InnerWidth
        Maximum.Left = pfl(5).InnerLeft + dpanlegal
        Maximum.Width = pfl(5).InnerWidth

        ' unsicher spans from the left of column 3 to the right of column 5. With InnerLeft 200
        ' and InnerRight 460, its width is 260. UnsafeDisabled shares its left edge.
        unsicher.Left = pfl(3).InnerLeft + dpanlegal
        unsicher.Width = pfl(5).InnerRight - pfl(3).InnerLeft
        Me.UnsafeDisabled.Left = unsicher.Left

        Erwartungswert.Left = pfl(6).InnerLeft + dpanlegal
        Erwartungswert.Width = pfl(6).InnerWidth

        Risiko.Left = pfl(7).InnerLeft + dpanlegal
        Risiko.Width = pfl(7).InnerWidth

        ' The control widens to the last column's absolute right edge plus 3 pixels.
        Me.Width = pfl.LastColumn.AbsoluteRight + 3

    End Sub

    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        ' The translator is looked up on each call, so captions follow whichever translator is
        ' current.
        Dim loc As Evdavik.ILocalizeString = Evdavik.Central.Instance.[Get](Of Evdavik.ILocalizeString)(Evdavik.Sole.Translator)

        Me.Normal.Text = loc("VC.Norm")
        Me.Maximum.Text = loc("VC.Maximum")
        Me.Minimum.Text = loc("VC.Minimum")
        Me.Erwartungswert.Text = loc("VC.Erwartungwert")
        Me.Risiko.Text = loc("VC.Planungsunsicherheit")
        Me.unsicher.Text = loc("VC.UnsicherheitdurchMaßnahmen")
        Me.sicher.Text = loc("VC.geplanteMaßnahmem")
        Me.UnsafeDisabled.Text = loc("VC.UnsicherheitAbschalten")
    End Sub

End Class
