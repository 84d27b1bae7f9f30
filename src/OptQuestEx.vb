' Records errors for the whole program: ShowException and ShowOQExException first append the error
' to an Exception.log file, and show a message box only when ShowDebug is set. ShowDebug and
' CurrentFile are shared across the process and read on every call, so setting them once changes
' the behaviour for all callers.
Imports com.qualavan.optquest

#Region " Error Handling Utilities "
Public Class OptQuestEx

#Region " Members "
	Private Shared _ShowDebug As Boolean
	''' <summary>
	''' Written as the first line of each log entry, to tie the entry to the file in use.
	''' </summary>
	Private Shared _CurrentFile As String
#End Region

#Region " Properties "
	Public Shared Property ShowDebug() As Boolean
		Get
			Return _ShowDebug
		End Get
		Set(ByVal Value As Boolean)
			_ShowDebug = Value
		End Set
	End Property

	Public Shared Property CurrentFile() As String
		Get
			Return _CurrentFile
		End Get
		Set(ByVal Value As String)
			_CurrentFile = Value
		End Set
	End Property
#End Region

#Region " Methods "
	Public Shared Sub ShowException(ByVal ex As Exception)
		LogException(ex)
		If Not ShowDebug Then Exit Sub
		MessageBox.Show(ex.ToString, "Debug Info", MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Sub

	Public Shared Sub ShowOQExException(ByVal oqex As com.qualavan.optquest.COptQuestException)
		LogOQException(oqex)
		If Not ShowDebug Then Exit Sub
		MessageBox.Show(oqex.Description, "Debug Info", MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Sub

	''' <summary>
	''' Appends to Exception.log in the temp directory, because True opens the file for appending.
	''' Each entry holds the current file, the local time, the full exception text and a spacer
	''' line. Any failure while logging is swallowed, so the caller's handling goes on.
	''' </summary>
	Public Shared Sub LogException(ByVal theException As Exception)
		Try
			Dim fileName As String = System.IO.Path.GetTempPath & "Exception.log"
			Dim logFile As New System.IO.StreamWriter(fileName, True)
			logFile.WriteLine(CurrentFile)
			logFile.WriteLine(DateTime.Now.ToString)
			logFile.WriteLine(theException.ToString)
			logFile.WriteLine("  ")
			logFile.Close()
		Catch ex As Exception
		End Try
	End Sub

	Public Shared Sub LogOQException(ByVal theException As com.qualavan.optquest.COptQuestException)
		Try
			Dim fileName As String
			' Unlike LogException, this entry goes to Exception.log in the current working
			' directory and records only the Description.
			fileName = System.IO.Directory.GetCurrentDirectory & "\" & "Exception.log"
			Dim logFile As New System.IO.StreamWriter(fileName, True)
			logFile.WriteLine(CurrentFile)
			logFile.WriteLine(DateTime.Now.ToString)
			logFile.WriteLine(theException.Description)
			logFile.WriteLine("  ")
			logFile.Close()
		Catch ex As Exception
		End Try
	End Sub
#End Region

End Class
#End Region
