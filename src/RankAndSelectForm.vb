''' <summary>
''' MDI child form on the Optimization node while rank and select compares the best solutions.
''' </summary>
Public Class RankAndSelectForm
    Inherits RefineProgressForm

    Public Delegate Sub UpdateDisplay()

    ''' <summary>
    ''' Lists the opt.RankSelectSolutionCount best solutions and hooks the form on the run.
    ''' </summary>
    Public Sub New(ByVal parent As ExplorerForm, ByVal opt As Optimization)
        MyBase.New(parent, opt, opt.RankSelectSolutionCount)
        opt.RankAndSelectDisplaySubroutine = AddressOf DisplayReplication
    End Sub

    Protected Overrides ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.RankAndSelectFormStrings"
        End Get
    End Property

    ''' <summary>
    ''' Shows the selected best: the best solution once the compared ones have been ranked again.
    ''' </summary>
    Public Sub RankAndSelectComplete()
        DisplayComplete()
    End Sub
End Class
