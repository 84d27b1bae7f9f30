' Constraint form that passes construction to ConstraintForm and overrides only the name of its
' string resource.
Imports System.Windows.Forms
Public Class ArenaConstraintForm
	Inherits ConstraintForm

	Public Sub New(ByVal parent As ExplorerForm)
		MyBase.new(parent)
	End Sub

	Protected Overrides ReadOnly Property MyStrings() As String
		Get
			Return "QualaVan.OptQuestNETApp.ArenaConstraintFormStrings"
		End Get
	End Property

End Class
