' Arena variant of the post-optimization form: it reads its own resource strings and hides the
' update-model button after the base initialization has run.
Option Explicit On 
Option Strict On


Public Class ArenaPostOptimizationForm
    Inherits PostOptimizationForm


    Public Sub New(ByVal parent As ExplorerForm, ByVal problem As ProblemDefinition, ByVal opt As Optimization)
        MyBase.New(parent, problem, opt)
    End Sub

    Protected Overrides ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ArenaPostOptimizationFormStrings"
        End Get
    End Property


    Protected Overrides Sub InitForm()

        MyBase.InitForm()
        BtnUpdateModel.Visible = False
    End Sub

End Class
