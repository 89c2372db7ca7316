Namespace welneVia

	Public Class Tool_About_FORM

		''' <summary>
		''' Form to show usual info about the welneVia Creator and Version.
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
			' The UI culture must be set before InitializeComponent, because ApplyResources picks
			' the localized texts for the current UI culture. This changes the calling thread's
			' culture, and it stays changed after the form closes.
			Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(lang_NAME)
			InitializeComponent()

		End Sub

		''' <summary>
		''' Loading Form Data
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Sub Tool_About_FORMLoad(ByVal sender As System.Object, ByVal e As System.EventArgs)
			' Both values start empty and show as empty unless ReadUserData writes back through
			' its parameters.
			Dim UserName As String = ""
			Dim UserKey As String = ""
			ReadUserData(UserName, UserKey)

			' Load runs after InitializeComponent, so this text replaces whatever the resources
			' put in Label_Build.
			Label_Build.Text = "welneVia 2012 v5.2.0"
			TextBox_UserName.Text = UserName
			TextBox_UserKey.Text = UserKey

		End Sub

		''' <summary>
		''' Mouse enter on Web Link Label
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Sub Label_LinkMouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs)
			' MouseHover fires only after the pointer rests on the label, not on entry. Both
			' handlers derive from the form's font, not the label's own.
			Label_Link.Font = New Font(Me.Font, FontStyle.Bold)
		End Sub

		''' <summary>
		''' Mouse leave on Web Link Label
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Sub Label_LinkMouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Label_Link.Font = New Font(Me.Font, FontStyle.Regular)
		End Sub

		''' <summary>
		''' Link to the product web site
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Sub Label_LinkClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
			' The address comes from a localized resource, so it can differ per language.
			' Process.Start hands it to the default browser.
			Dim URL As String = myFUNCTION_GetResource("2005_www.welneVia.com")
			Process.Start(URL)
		End Sub

		''' <summary>
		''' Close form by clicking Button OK
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Sub Button_OKClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Me.Close()
		End Sub

	End Class

End Namespace
