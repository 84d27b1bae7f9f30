''' <summary>
''' Options form that defers construction to OptionsForm and supplies its own string resource name.
''' </summary>
Public Class ArenaOptionsForm
	Inherits OptionsForm

	Public Sub New(ByVal parent As ExplorerForm)
		MyBase.new(parent)
	End Sub

	Protected Overrides ReadOnly Property MyStrings() As String
		Get
			Return "QualaVan.OptQuestNETApp.ArenaOptionsFormStrings"
		End Get
	End Property

End Class
