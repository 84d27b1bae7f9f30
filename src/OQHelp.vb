Imports System.IO

''' <summary>
''' Maps each window type to a topic in a compiled help file stored beside the executable. Init must
''' run first; until then _HelpEnabled is False and both Show methods do nothing.
''' </summary>
Public Class OQHelp

#Region "Private Member variables"
    ''' <summary>
    ''' Set by Init to the executable's folder plus the help file name; every Help.ShowHelp call
    ''' reads it, and it stays Nothing before Init, which the enabled flag guards against.
    ''' </summary>
    Private Shared _HelpPath As String
    ''' <summary>
    ''' Shared Boolean that starts as False, so a call to either Show method before Init returns
    ''' without doing anything.
    ''' </summary>
    Private Shared _HelpEnabled As Boolean

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Each constant is a page name inside the compiled help file, and ShowHelp passes it as the
    ''' topic to open for one window type.
    ''' </summary>
    Private Const CONTENTS As String = "Introduction_to_OptQuest_for_Arena.htm"
    Private Const STARTUPHELP As String = "Starting_OptQuest.htm"
    Private Const VARIABLELISTHELP As String = "Controls.htm"
    Private Const OUTPUTVARIABLELISTHELP As String = "Responses.htm"
    Private Const CONSTRAINTLISTHELP As String = "Constraints_window.htm"
    Private Const OBJECTIVELISTHELP As String = "Objectives_Summary.htm"
    Private Const SUGGESTEDSOLUTIONSHELP As String = "Suggested_solutions_window.htm"
    Private Const EDITSUGGESTEDSOLEHELP As String = "Solution_Editor.htm"
    Private Const OPTIONSHELP As String = "Options_Form.htm"
    Private Const SOLUTIONHELP As String = "Optimization_Progress.htm"
    Private Const POSTOPTIMIZATIONHELP As String = "Best_Solutions.htm"
    Private Const DISPLAYONESOLUTIONHELP As String = "Solution_Details.htm"
    Private Const VARIABLEHELP As String = "Control_Editor.htm"
    Private Const CONSTRAINTHELP As String = "Constraint_Editor.htm"
    Private Const OBJECTIVEHELP As String = "Objective_Editor.htm"
    Private Const REFINESOLUTIONSHELP As String = "Refine_Solutions.htm"
    Private Const ADDREPLICATIONSHELP As String = "Progress_of_Additional_Replications.htm"
    Private Const RANKSELECTHELP As String = "Progress_of_Rank_and_Select.htm"

#End Region

#Region "Public methods"
    Public Shared Sub Init()
        ' The file's existence is checked only once here. Creating or deleting the file afterwards
        ' has no effect until Init runs again.
        _HelpPath = Application.StartupPath & "\ArenaOptquest.chm"
        ' FileInfo.Exists returns False instead of throwing when the file is missing, so a missing
        ' help file only disables help.
        Dim fi As New FileInfo(_HelpPath)
        If fi.Exists Then
            _HelpEnabled = True
        Else
            _HelpEnabled = False
        End If

    End Sub
    '--------------------------------
    Public Shared Sub ShowHelp(ByVal theForm As Form)
        Try
            ' Both guards exit quietly, so callers can bind help keys without checking for a form
            ' or a help file themselves.
            If theForm Is Nothing Then Exit Sub
            If Not _HelpEnabled Then Exit Sub
            Dim sTopicID As String

            'What form is this?
            If TypeOf theForm Is StartUpForm Then
                sTopicID = STARTUPHELP
            ElseIf TypeOf theForm Is VariableListForm Then
                sTopicID = VARIABLELISTHELP
            ElseIf TypeOf theForm Is OutputVariableListForm Then
                sTopicID = OUTPUTVARIABLELISTHELP
            ElseIf TypeOf theForm Is ConstraintListForm Then
                sTopicID = CONSTRAINTLISTHELP
            ElseIf TypeOf theForm Is ObjectiveListForm Then
                sTopicID = OBJECTIVELISTHELP
            ElseIf TypeOf theForm Is SuggestedSolutionsForm Then
                sTopicID = SUGGESTEDSOLUTIONSHELP
            ElseIf TypeOf theForm Is SolutionEditorForm Then
                sTopicID = EDITSUGGESTEDSOLEHELP
            ElseIf TypeOf theForm Is OptionsForm Then
                sTopicID = OPTIONSHELP
            ElseIf TypeOf theForm Is SolutionForm Then
                sTopicID = SOLUTIONHELP
            ElseIf TypeOf theForm Is PostOptimizationForm Then
                sTopicID = POSTOPTIMIZATIONHELP
            ElseIf TypeOf theForm Is DisplayOneSolutionForm Then
                sTopicID = DISPLAYONESOLUTIONHELP
            ElseIf TypeOf theForm Is VariableForm Then
                sTopicID = VARIABLEHELP
            ElseIf TypeOf theForm Is ObjectiveEditor Then
                sTopicID = OBJECTIVEHELP
            ElseIf TypeOf theForm Is ConstraintForm Then
                sTopicID = CONSTRAINTHELP
            ElseIf TypeOf theForm Is AdvancedOptimizationForm Then
                sTopicID = REFINESOLUTIONSHELP
            ElseIf TypeOf theForm Is AddReplicationsForm Then
                sTopicID = ADDREPLICATIONSHELP
            ElseIf TypeOf theForm Is RankAndSelectForm Then
                sTopicID = RANKSELECTHELP
            Else
                ' Forms that are not listed here fall back to the startup topic.
                sTopicID = STARTUPHELP
            End If

            ' HelpNavigator.Topic opens the named page in the help file, with theForm as the owner
            ' window; for example, a ConstraintForm opens Constraint_Editor.htm.
            Help.ShowHelp(theForm, _HelpPath, HelpNavigator.Topic, sTopicID)
        Catch ex As Exception
            ' Any exception from the type tests or the help viewer is handed to ShowException
            ' rather than reaching the caller.
            ShowException(ex)
        End Try

    End Sub
    '--------------------------------
    Public Shared Sub ShowContents(ByVal theForm As Form)
        Try
            If theForm Is Nothing Then Exit Sub
            If Not _HelpEnabled Then Exit Sub
            ' Without a navigator, Help.ShowHelp opens the help file at its default contents
            ' rather than at a topic, using the same guards as ShowHelp.
            Help.ShowHelp(theForm, _HelpPath)
        Catch ex As Exception
            ShowException(ex)
        End Try

    End Sub
#End Region

End Class
