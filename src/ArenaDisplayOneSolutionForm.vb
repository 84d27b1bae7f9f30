' Single-solution display form that hands the parent, problem, solution index and optimization
' straight to DisplayOneSolutionForm, and overrides only its string resource name.
Imports QualaVan.OptQuestNET

Public Class ArenaDisplayOneSolutionForm
	Inherits DisplayOneSolutionForm

	Public Sub New(ByVal parent As ExplorerForm, ByVal problem As ProblemDefinition, ByVal solution As Integer, ByVal opt As Optimization)
		MyBase.new(parent, problem, solution, opt)
	End Sub

	Protected Overrides ReadOnly Property MyStrings() As String
		Get
			Return "QualaVan.OptQuestNETApp.ArenaDisplayOneSolutionFormStrings"
		End Get
	End Property


End Class
