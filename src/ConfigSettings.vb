Imports System.Windows.Forms
Imports System.IO


''' 
''' <summary>
''' This class is used to manage the serialization and deserialization of a config file used
''' to store publicly stored user preferences (window location, last saved file, etc)
''' </summary>
''' 
''' <remarks>
''' The config file is persisted in the %LocalAppData%\QualaVan\OptQuest for Arena folder - e.g.
''' C:\Documents and Settings\<username>\Local Settings\Application Data
''' </remarks>
''' 
Public Class ConfigSettings

#Region " Instance Fields "
    ''' <summary>
    ''' Rectangle is a value type, so unset bounds are all zero rather than Nothing.
    ''' </summary>
    Private _windowBounds As System.Drawing.Rectangle
    Private _windowMaximized As Boolean
    Private _recentFile1 As String
    Private _recentFile2 As String
    Private _recentFile3 As String
    Private _recentFile4 As String

#End Region

#Region " Instance Methods "


    Public Property WindowMaximized() As Boolean
        Get
            Return _windowMaximized
        End Get
        Set(ByVal Value As Boolean)
            _windowMaximized = Value
        End Set
    End Property
    Public Property WindowBounds() As Rectangle
        Get
            Return _windowBounds
        End Get
        Set(ByVal Value As Rectangle)
            _windowBounds = Value
        End Set
    End Property

    ''' <summary>
    ''' The four recent-file slots are independent properties; nothing here orders them, shifts
    ''' them, or removes duplicates.
    ''' </summary>
    Public Property RecentFile1() As String
        Get
            Return _recentFile1
        End Get
        Set(ByVal Value As String)
            _recentFile1 = Value
        End Set
    End Property

    Public Property RecentFile2() As String
        Get
            Return _recentFile2
        End Get
        Set(ByVal Value As String)
            _recentFile2 = Value
        End Set
    End Property

    Public Property RecentFile3() As String
        Get
            Return _recentFile3
        End Get
        Set(ByVal Value As String)
            _recentFile3 = Value
        End Set
    End Property

    Public Property RecentFile4() As String
        Get
            Return _recentFile4
        End Get
        Set(ByVal Value As String)
            _recentFile4 = Value
        End Set
    End Property
#End Region


#Region " Shared Methods "


    ''' <value>The full pathname where the config file is stored</value>
    Public Shared ReadOnly Property ConfigFilePath() As String
        Get
            ' This path comes from Application.CompanyName and ProductName, which are read from
            ' the assembly attributes. Changing either attribute moves the file, and previously
            ' saved settings are no longer found.
            Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\" + Application.CompanyName + "\" + Application.ProductName + "\" + "Config.ini"
        End Get
    End Property

    ''' <value>The folder where the config file is stored</value>
    Public Shared ReadOnly Property ConfigFileDirectory() As String
        Get
            ' Must remain the folder that contains ConfigFilePath; the two paths are built
            ' separately.
            Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\" + Application.CompanyName + "\" + Application.ProductName
        End Get
    End Property

#End Region

End Class
