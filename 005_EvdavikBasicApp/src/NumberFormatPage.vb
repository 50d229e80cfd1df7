' Lets the user edit the number formats held in nf, one entry at a time. Selecting an entry in
' ListBox1 first writes the controls back into the entry loaded before (m_current), then loads the
' new entry into the controls. The form's Apply event also writes the controls back. So m_current
' is the shared state between loading and saving.
Imports teldarel.common

''' <summary>
''' numberformat page
''' </summary>
Partial Public Class NumberFormatPage
	Public Sub New(ByVal form As Evdavik.Documents.IFormOptions, ByVal nf As NumberFormats)
		InitializeComponent()
		Me.Text = "Zahlenformate"
		Me.nf = nf
		For Each c As currency In nf.Formats
			ListBox1.Items.Add(nf.GetLabel(c.name))
		Next
		'register apply clicked to save the data scanned here
		AddHandler form.ApplyClicked, AddressOf OnApply

		Dim T = Central.Instance.Get(Of ILocalizeString)(Sole.Translator)
		' Replaces the title set above with the translated one.
		Text = T("Settings.Numberformats")
		LCurrency.Text = T("Settings.Currency")
		LDecimal.Text = T("Settings.Decimal")
		LExponent.Text = T("Settings.Exponent")

		m_thousand = T("Number.ThousandSymbol")
		m_million = T("Number.MillionSymbol")

		ExponentBox.Items.Clear()
		ExponentBox.Items.Add(T("Number.NoExponent"))
		ExponentBox.Items.Add(T("Number.TExponent"))
		ExponentBox.Items.Add(T("Number.MExponent"))

		' Raises SelectedIndexChanged, which loads the first entry.
		ListBox1.SelectedIndex = 0

	End Sub

	Protected Sub SetCurreny(ByVal currency As currency)
		m_current = currency
		CurrencyText.Text = m_current.text
		Digits.SetIntValue(m_current.digits)
		' Exponent 3 maps to index 1 and 6 to index 2; any other value, such as 4, shows index 0
		' and is saved back as 0.
		Select Case m_current.exponent
			Case 3
				ExponentBox.SelectedIndex = 1
			Case 6
				ExponentBox.SelectedIndex = 2
			Case Else
				ExponentBox.SelectedIndex = 0
		End Select
		' Text and exponent can be edited only for the entry named "currency".
		ExponentBox.Enabled = m_current.name = "currency"
		CurrencyText.Enabled = m_current.name = "currency"
	End Sub


	Protected Sub GetCurrency()
		' Disabled controls are skipped, so other entries keep their text and exponent.
		If CurrencyText.Enabled Then
			m_current.text = CurrencyText.Text
		End If
		If Digits.Enabled Then
			Digits.GetIntValue(m_current.digits)
		End If

		If Me.ExponentBox.Enabled Then
			Select Case Me.ExponentBox.SelectedIndex
				Case 1
					m_current.exponent = 3
					m_current.exponenttext = m_thousand
				Case 2
					m_current.exponent = 6
					m_current.exponenttext = m_million
				Case Else
					m_current.exponent = 0
					m_current.exponenttext = String.Empty
			End Select
		End If
	End Sub

	Public Sub OnApply(ByVal bOK As Boolean)
		GetCurrency()
	End Sub

	Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox1.SelectedIndexChanged
		' Nothing has been loaded before the first selection, so there is nothing to save.
		If Not m_current Is Nothing Then
			GetCurrency()
		End If
		' List rows were added in nf.Formats order, so the row index addresses the same entry.
		SetCurreny(Me.nf.Formats(ListBox1.SelectedIndex))
	End Sub


	Private nf As NumberFormats
	Private m_current As currency
	Private m_thousand As String, m_million As String
End Class
