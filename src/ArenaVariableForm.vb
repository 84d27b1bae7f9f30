''' <summary>
''' Edit form for one or several Arena controls; only the titles differ from VariableForm.
''' </summary>
Public Class ArenaVariableForm
    Inherits VariableForm

    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.new(parent)
    End Sub

#Region "Instance Properties"
    Protected Overrides ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ArenaVariableFormStrings"
        End Get
    End Property
#End Region

    ' This function sets the labels, etc.  The label for the variable information is
    ' customized depending on whether the form is handling only one variable or multiple
    ' variables.
    Protected Overrides Sub SetSimulationSpecificFields()
        Try
            Dim strings As New Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
            ' The base sets its fields first, so the labels set below replace the base ones.
            MyBase.SetSimulationSpecificFields()

            ' No list means one variable is edited, so the title names its category and the name
            ' label reads as a control name.
            If m_varList Is Nothing Then
                LabelTitle.Text = strings.GetString("STR_CONTROL") & " " & m_var.SimulationVar.Category
                NameLbl.Text = strings.GetString("STR_CONTROLNAME")
            Else
                LabelTitle.Text = strings.GetString("STR_CONTROLS")
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

End Class
