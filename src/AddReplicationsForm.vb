''' <summary>
''' MDI child form on the Optimization node while the best solutions get additional replications.
''' </summary>
Public Class AddReplicationsForm
    Inherits RefineProgressForm

    Public Delegate Sub UpdateDisplay()

    ''' <summary>
    ''' Lists the opt.ReplicationSolutionCount best solutions and hooks the form on the run.
    ''' </summary>
    Public Sub New(ByVal parent As ExplorerForm, ByVal opt As Optimization)
        MyBase.New(parent, opt, opt.ReplicationSolutionCount)
        opt.ReplicationDisplaySubroutine = AddressOf DisplayReplication
    End Sub

    Protected Overrides ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.AddReplicationsFormStrings"
        End Get
    End Property

    Public Sub ReplicationsComplete()
        DisplayComplete()
    End Sub
End Class
