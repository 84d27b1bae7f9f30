' Holds one optimization objective (name, description, expression text, maximize/minimize
' direction and status flags) and keeps a dirty flag up to date. The name, description,
' expression, active and direction setters set the flag only when the value really changes, while
' the validity flags and the dirty and new flags are stored as given. The parameterless
' constructor takes the default name from a resource table, and the copy constructor and SetEqual
' copy another instance field by field. Modified and NewObjective are marked XmlIgnore, so XML
' serialization leaves them out.
Imports System.Xml.Serialization

Public Class Objective

    ''' <summary>
    ''' Backing fields are Protected so subclasses can set them without going through the
    ''' change-tracking setters.
    ''' </summary>
    Protected m_Name, m_Descr, m_Expression As String
    Protected m_ValidExpression As Boolean
    Protected m_LinearExpression As Boolean
    Protected m_Maximize As Boolean
    Protected m_Active As Boolean
    Protected m_Modified As Boolean
    Protected m_New As Boolean
    ''' <summary>
    ''' Names the resource base used by the constructor to look up the default name; subclasses can
    ''' override it to point at their own string table.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ObjectiveStrings"
        End Get
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            ' Comparison is an ordinal String.Equals, so setting the same text again leaves
            ' Modified untouched, while a change only in letter case counts as a change.
            If Not m_Name.Equals(Value) Then
                m_Name = Value
                m_Modified = True
            End If
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Descr
        End Get
        Set(ByVal Value As String)
            If Not m_Descr.Equals(Value) Then
                m_Descr = Value
                m_Modified = True
            End If
        End Set
    End Property

    Public Property Expression() As String
        Get
            Return m_Expression
        End Get
        Set(ByVal Value As String)
            If Not m_Expression.Equals(Value) Then
                m_Expression = Value
                m_Modified = True
            End If
        End Set
    End Property

    Public Property ValidExpression() As Boolean
        Get
            Return m_ValidExpression
        End Get
        Set(ByVal Value As Boolean)
            ' Unlike the other properties, no change tracking: a validation result is not treated
            ' as a user edit.
            m_ValidExpression = Value
        End Set
    End Property

    Public Property LinearExpression() As Boolean
        Get
            Return m_LinearExpression
        End Get
        Set(ByVal Value As Boolean)
            m_LinearExpression = Value
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return m_Active
        End Get
        Set(ByVal Value As Boolean)
            If m_Active <> Value Then
                m_Active = Value
                m_Modified = True
            End If
        End Set
    End Property

    Public Property Maximize() As Boolean
        Get
            Return m_Maximize
        End Get
        Set(ByVal Value As Boolean)
            If m_Maximize <> Value Then
                m_Maximize = Value
                m_Modified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML serialization, so a deserialized objective keeps whatever the constructor
    ''' set for it.
    ''' </summary>
    <XmlIgnore()> Public Property Modified() As Boolean
        Get
            Return m_Modified
        End Get
        Set(ByVal Value As Boolean)
            m_Modified = Value
        End Set
    End Property

    <XmlIgnore()> Public Property NewObjective() As Boolean
        Get
            Return m_New
        End Get
        Set(ByVal Value As Boolean)
            m_New = Value
        End Set
    End Property

    Public Sub New()
        ' The lookup goes through MyStrings, so an override in a subclass decides where
        ' STR_DEFAULTNAME is read from.
        Dim rm As New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
        m_Name = rm.GetString("STR_DEFAULTNAME")
        m_Descr = ""
        m_Expression = ""
        m_ValidExpression = True
        m_LinearExpression = True
        m_Active = True
        m_Modified = False
        m_Maximize = True
        m_New = False
    End Sub

    ''' <summary>
    ''' This constructor does not read the resource table; every field comes from the original,
    ''' except m_New, which keeps its default of False.
    ''' </summary>
    Public Sub New(ByVal original As Objective)
        SetEqual(original)
    End Sub

    ''' <summary>
    ''' Assigns the fields directly, so Modified ends up equal to the original's flag rather than
    ''' being set by the setters; m_New is not copied.
    ''' </summary>
    Public Sub SetEqual(ByVal original As Objective)
        'Objective name
        m_Name = original.Name
        m_Descr = original.Description
        m_Expression = original.Expression
        m_ValidExpression = original.ValidExpression
        m_LinearExpression = original.LinearExpression
        m_Active = original.Active
        m_Modified = original.Modified

        'Maximize flag
        m_Maximize = original.Maximize
    End Sub

End Class
