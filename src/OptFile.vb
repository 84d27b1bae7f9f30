' Converts optimization problem definitions and application settings to and from XML files through
' XmlSerializer. Both readers attach the same two shared handlers, so unexpected elements or
' attributes are printed to the console and skipped rather than stopping the read. Problem-file
' reads and writes show an error and rethrow it. Config-file reads and writes show errors but
' swallow them, leaving the caller's settings unchanged.
Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml

Public Class OptFile

    ''' <summary>
    ''' The private constructor blocks instances, since every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Protected Shared Sub serializer_UnknownNode(ByVal sender As Object, ByVal e As XmlNodeEventArgs)
        Console.WriteLine("Unknown Node:" & e.Name & ControlChars.Tab & e.Text)
    End Sub

    Protected Shared Sub serializer_UnknownAttribute(ByVal sender As Object, ByVal e As XmlAttributeEventArgs)
        Dim attr As XmlAttribute = e.Attr
        Console.WriteLine("Unknown attribute " & attr.Name & "='" + attr.Value + "'")
    End Sub

    ''' <summary>
    ''' The result comes back through the ByRef argument, which is assigned only on a successful
    ''' deserialize.
    ''' </summary>
    Public Shared Sub ReadOptFile(ByVal filePath As String, ByRef problem As ProblemDefinition)
        Dim serializer As New XmlSerializer(GetType(ProblemDefinition))
        AddHandler serializer.UnknownNode, AddressOf serializer_UnknownNode
        AddHandler serializer.UnknownAttribute, AddressOf serializer_UnknownAttribute

        Try
            Using readfile As New FileStream(filePath, FileMode.Open)
                problem = DirectCast(serializer.Deserialize(readfile), ProblemDefinition)
            End Using
        Catch e As Exception
            OptQuestEx.ShowException(e)
            Throw e
        End Try
    End Sub

    Public Shared Sub ReadConfigFile(ByRef config As ConfigSettings)
        Dim fs As FileStream = Nothing
        Dim filePath As String = ConfigSettings.ConfigFilePath

        Dim serializer As New XmlSerializer(GetType(ConfigSettings))
        AddHandler serializer.UnknownNode, AddressOf serializer_UnknownNode
        AddHandler serializer.UnknownAttribute, AddressOf serializer_UnknownAttribute

        ' FileMode.Open fails on a missing file or folder, so these branches decide whether there
        ' is anything to deserialize.
        Try
            fs = New FileStream(filePath, FileMode.Open)
        Catch e As DirectoryNotFoundException
            ' On a first run the folder and an empty file are created, and the method returns
            ' without deserializing, so config keeps its defaults.
            System.IO.Directory.CreateDirectory(ConfigSettings.ConfigFileDirectory)
            fs = New FileStream(filePath, FileMode.OpenOrCreate)
            fs.Close()
            Exit Sub
        Catch e As Exception
            ' Any other open failure leaves fs as Nothing, so the next block skips
            ' deserialization.
            OptQuestEx.ShowException(e)
        End Try

        Try
            If fs IsNot Nothing Then
                config = DirectCast(serializer.Deserialize(fs), ConfigSettings)
                fs.Close()
            End If
        Catch e As Exception
            OptQuestEx.ShowException(e)
            fs.Close()
        End Try
    End Sub

    Public Shared Sub WriteOptFile(ByVal filePath As String, ByVal problem As ProblemDefinition)
        ' The writer is created outside the Try, so it replaces any existing file, and a failure
        ' to open it propagates without being shown.
        Dim file As New StreamWriter(filePath)
        Try
            Dim serializer As New XmlSerializer(GetType(QualaVan.OptQuestNETApp.ProblemDefinition))
            serializer.Serialize(DirectCast(file, TextWriter), problem)
            file.Close()
        Catch e As Exception
            file.Close()
            OptQuestEx.ShowException(e)
            Throw e
        End Try
    End Sub

    Public Shared Sub WriteConfigFile(ByVal config As ConfigSettings)
        Dim filePath As String = ConfigSettings.ConfigFilePath

        Dim file As New StreamWriter(filePath)
        Try
            Dim serializer As New XmlSerializer(GetType(ConfigSettings))
            serializer.Serialize(DirectCast(file, TextWriter), config)
            file.Close()
        Catch e As Exception
            file.Close()
            ' Unlike WriteOptFile, the error is not rethrown.
            OptQuestEx.ShowException(e)
        End Try
    End Sub

    Public Shared Function IsXMLFormat(ByVal filePath As String) As Boolean
        Dim retVal As Boolean = False
        Try
            Using file As New StreamReader(filePath)
                Dim line As String = file.ReadLine
                ' Only the first line is tested, so a file is treated as XML when that line
                ' carries an XML declaration. An empty file returns Nothing here, which ends in
                ' the catch branch and yields False.
                If line.IndexOf("xml version") >= 0 Then
                    retVal = True
                End If
            End Using
            Return retVal
        Catch e As Exception
            OptQuestEx.ShowException(e)
            Return False
        End Try
    End Function

End Class
