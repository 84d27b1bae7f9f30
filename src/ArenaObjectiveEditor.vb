' Objective editor that passes construction to ObjectiveEditor and reports the constraint form's
' string resource name as its own.
Imports System.Windows.Forms

Public Class ArenaObjectiveEditor
	Inherits ObjectiveEditor

	Public Sub New(ByVal parent As ExplorerForm)
		MyBase.new(parent)
	End Sub

	Protected Overrides ReadOnly Property MyStrings() As String
		Get
			Return "QualaVan.OptQuestNETApp.ArenaConstraintFormStrings"
		End Get
	End Property


End Class
