' Records the wall-clock start and end of a run and writes a short summary of when the best
' solution was found. SetOptStartTime and SetOptEndTime must run before PrintSummary, or it prints
' DateTime's default value.
#Region " Optimization Summary "
Public Class OptSummary
	Protected m_Opt As Optimization
	Protected m_StartTime As DateTime
	Protected m_EndTime As DateTime
	Protected m_TotalSimulationTime As TimeSpan

	Public Sub New(ByVal opt As Optimization)
		Me.m_Opt = opt
	End Sub

	Public Sub SetOptStartTime()
		Me.m_StartTime = DateTime.Now
	End Sub

	Public Sub SetOptEndTime()
		Me.m_EndTime = DateTime.Now
	End Sub

	Public Sub PrintSummary(ByVal log As System.IO.StreamWriter)
		Dim bestSolution As COptQuestSolution = Me.m_Opt.GetBestSolution()
		' If there is no best solution, nothing is written, not even the heading.
		If bestSolution Is Nothing Then
			Exit Sub
		End If
		log.WriteLine(" ")
		log.WriteLine("Optimization Summary")
		log.WriteLine("Optimization started at " & Me.m_StartTime.ToString() & " and ended at " & Me.m_EndTime.ToString())
		log.WriteLine("Best solution generated at simulation " & bestSolution.GetIteration().ToString() & " of " & Me.m_Opt.GetNumberofCompletedIterations().ToString() & " total simulations.")
		log.WriteLine(" ")
		log.Flush()
	End Sub
End Class
#End Region
