''' <summary>
''' Shows the leasing instruments of one Anlage as a column of FormLeasing editors stacked in Box,
''' with m_instrumente holding the Leasing objects shown. SetAnlage must run before the other
''' members, because it stores the Anlage, factor inventory and intervals that ButtonNew_Click and
''' OnDeleteInstrument read, and it rebuilds the editors from a.Instrumente. Edits reach the Anlage
''' only when GetData or OnDeleteInstrument collects each editor's Leasing from Box.Controls and
''' replaces Instrumente. Each shown Leasing's DeleteRequested is wired to OnDeleteInstrument, which
''' drops that Leasing and rebuilds the view through SetAnlage.
''' </summary>
Public Class FormInstrumente
    Inherits System.Windows.Forms.UserControl

    Protected m_instrumente As Generic.List(Of norlebex.Anlagespiegel.Leasing)

    ''' <summary>
    ''' The Leasing list starts empty and is filled by SetAnlage and by ButtonNew_Click.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' WinForms rejects Color.Transparent as BackColor unless this style is set first, so the
        ' order of these two lines matters.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = Color.Transparent
        m_instrumente = New Generic.List(Of norlebex.Anlagespiegel.Leasing)
    End Sub


    Private Sub ButtonNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonNew.Click
        Dim fl As New FormLeasing
        Dim new_inst As New norlebex.Anlagespiegel.Leasing
        Dim i As Integer

        'Neuen Leasing-Namen erzeugen
        Dim run As Integer = 0
        Dim bez As String = m_anlage.bezeichnung


        Dim repeat As Boolean
        ' Tries the Anlage's name and then Name(1), Name(2) and so on until no instrument matches
        ' ignoring case; with "Pumpe" and "pumpe(1)" present, run 0 and run 1 clash and the loop
        ' settles on "Pumpe(2)".
        Do
            repeat = False
            If run > 0 Then
                bez = String.Format("{0}({1})", m_anlage.bezeichnung, run)
            End If
            run = run + 1

            For i = 0 To Me.m_instrumente.Count - 1
                If String.Equals(Me.m_instrumente(i).bezeichnung, bez, StringComparison.OrdinalIgnoreCase) Then
                    repeat = True
                    Exit For
                End If
            Next
        Loop While repeat

        new_inst.bezeichnung = bez
        new_inst.LeasingBeginn = m_anlage.anfang
        ' The new instrument is not yet in m_anlage.Instrumente; it gets there when GetData or
        ' OnDeleteInstrument rebuilds that array from the editors.
        Me.m_instrumente.Add(new_inst)

        fl.SetData(new_inst, m_anlage, Me.m_fi, m_intervalle)

        fl.Width = Me.Box.Width - 15
        Me.Box.AddLine(fl, fl.Height + 5)
        AddHandler new_inst.DeleteRequested, AddressOf OnDeleteInstrument
        ' The control grows to the bottom of Box plus a 5-pixel margin so that the new editor is
        ' not cut off.
        Me.Height = Me.Box.Bottom + 5
    End Sub

    Public Sub OnDeleteInstrument(ByVal z As Leasing)

        Dim fl As norlebex.Anlagespiegel.FormLeasing
        Dim lease_arr As New Generic.List(Of Leasing)
        For Each fl In Me.Box.Controls
            ' Reading each editor back first keeps unsaved edits in the remaining editors, because
            ' SetAnlage below recreates them all from Instrumente.
            fl.GetData()
            If z Is fl.Leasing Then
            Else
                lease_arr.Add(fl.Leasing)
            End If
        Next
        m_anlage.Instrumente = lease_arr.ToArray
        RemoveHandler z.DeleteRequested, AddressOf OnDeleteInstrument
        Me.SetAnlage(m_anlage, Me.m_fi, Me.m_intervalle)
    End Sub

    Protected m_anlage As Anlage
    Protected m_fi As norlebex.Risikofaktor.Faktoreninventar
    Protected m_intervalle As AnlageIntervalle

    Public Sub SetAnlage(ByVal a As Anlage, _
                         ByVal fi As norlebex.Risikofaktor.Faktoreninventar, _
                         ByVal int As AnlageIntervalle)
        Me.m_anlage = a
        Me.m_fi = fi
        Me.m_intervalle = int

        Dim lea As norlebex.Anlagespiegel.FormLeasing
        Dim leasings() As norlebex.Anlagespiegel.Leasing

        Me.Box.Clear()
        Me.m_instrumente.Clear()

        leasings = a.Instrumente
        For Each leasing As norlebex.Anlagespiegel.Leasing In leasings
            lea = New norlebex.Anlagespiegel.FormLeasing
            lea.SetData(leasing, a, fi, int)

            lea.Width = Me.Box.Width - 15
            Me.Box.AddLine(lea, lea.Height + 5)
            Me.m_instrumente.Add(leasing)
            ' Removing before adding leaves exactly one subscription when SetAnlage runs again on
            ' the same Leasing objects, so a single delete request is not handled twice.
            RemoveHandler leasing.DeleteRequested, AddressOf OnDeleteInstrument
            AddHandler leasing.DeleteRequested, AddressOf OnDeleteInstrument
        Next
        Me.Height = Me.Box.Bottom + 5
    End Sub

    Public Sub GetData()
        Dim lease_arr As New Generic.List(Of Leasing)
        For Each fl As norlebex.Anlagespiegel.FormLeasing In Me.Box.Controls
            fl.GetData()
            lease_arr.Add(fl.Leasing)
        Next
        m_anlage.Instrumente = lease_arr.ToArray()
    End Sub

End Class
