''' <summary>
''' Suggested-solutions form whose only change from its base is naming a different string resource
''' set.
''' </summary>
Public Class ArenaSuggestedSolutionsForm
	Inherits SuggestedSolutionsForm

	Public Sub New(ByVal parent As ExplorerForm)
		MyBase.New(parent)
	End Sub
	Protected Overrides ReadOnly Property MyStrings() As String
		Get
			Return "QualaVan.OptQuestNETApp.ArenaSuggestedSolutionsFormStrings"
		End Get
	End Property

End Class
