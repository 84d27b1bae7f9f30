' Holds one optimization constraint: its name, description, expression text, validity, linearity
' and inclusion flags, and a reference to an optimizer-side constraint object. The Name,
' Description, Expression and Included setters raise the Modified flag only when the new value
' differs from the stored one. The other setters just store their value. Four properties are
' excluded from XML serialization. The default constructor loads a default name from a resource
' table. The copy constructor and SetEqual copy the scalar state from another instance, so an edit
' can be rolled back.
Imports System.Xml.Serialization
Imports com.qualavan.optquest

Public Class Constraint

#Region " Public Enumerations "

    ''' <summary>
    ''' Comparison kinds ordered from strictly-less to strictly-greater, with UNKNOWN as a sixth
    ''' value.
    ''' </summary>
    Public Enum ConstraintOperatorType
        LT
        LE
        EQ
        GE
        GT
        UNKNOWN
    End Enum
#End Region

#Region " Instance Fields "
    Protected m_Name As String
    Protected m_Descr As String
    Protected m_Expression As String
    Protected m_ValidExpression As Boolean
    Protected m_LinearExpression As Boolean
    Protected m_VaryingBounds As Boolean
    Protected m_Included As Boolean
    Protected m_Modified As Boolean
    Protected m_New As Boolean
    Protected m_OptQuestConstraint As COptQuestStringConstraint
#End Region

    ''' <summary>
    ''' Base name of the resource table the constructor reads the default name from. Because it is
    ''' Overridable and is read inside the base constructor, a derived class's override is already
    ''' in effect there.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ConstraintStrings"
        End Get
    End Property
#Region " Instance Properties "
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            'Don't want to set modified flag unless value is different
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
            ' Same change test as Name: assigning the current text leaves Modified untouched.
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

    ''' <summary>
    ''' Unlike Name, this flag and LinearExpression are stored without touching Modified, so
    ''' changing only them does not mark the constraint as edited.
    ''' </summary>
    Public Property ValidExpression() As Boolean
        Get
            Return m_ValidExpression
        End Get
        Set(ByVal Value As Boolean)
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
    ''' <summary>
    ''' Excluded from XML serialization, so a deserialized instance keeps the constructor default of
    ''' False.
    ''' </summary>
    <XmlIgnore()> _
    Public Property VaryingBounds() As Boolean
        Get
            Return m_VaryingBounds
        End Get
        Set(ByVal Value As Boolean)
            m_VaryingBounds = Value
        End Set
    End Property

    Public Property Included() As Boolean
        Get
            Return m_Included
        End Get
        Set(ByVal Value As Boolean)
            ' Booleans are compared by value, so re-assigning the same inclusion state does not
            ' mark the constraint modified.
            If m_Included <> Value Then
                m_Included = Value
                m_Modified = True
            End If
        End Set
    End Property
    <XmlIgnore()> _
    Public Property NewConstraint() As Boolean
        Get
            Return m_New
        End Get
        Set(ByVal Value As Boolean)
            m_New = Value
        End Set
    End Property
    ''' <summary>
    ''' The optimizer-side object is neither serialized nor copied by SetEqual, so a copy starts
    ''' with no such reference.
    ''' </summary>
    <XmlIgnore()> _
    Public Property OptQuestConstraint() As COptQuestStringConstraint
        Get
            Return m_OptQuestConstraint
        End Get
        Set(ByVal Value As COptQuestStringConstraint)
            m_OptQuestConstraint = Value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Modified() As Boolean
        Get
            Return m_Modified
        End Get
        Set(ByVal Value As Boolean)
            m_Modified = Value
        End Set
    End Property
#End Region

#Region " Constructor "
    Public Sub New()
        ' The resource lookup uses the runtime type's assembly, so a subclass defined in another
        ' assembly reads its own resources.
        Dim rmStrings As New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
        m_Name = rmStrings.GetString("STR_DEFAULTNAME")
        m_Descr = ""
        m_Expression = ""
        ' New constraints start valid, linear, included, unmodified and not flagged as new.
        m_ValidExpression = True
        m_LinearExpression = True
        m_VaryingBounds = False
        m_Included = True
        m_Modified = False
        m_New = False
    End Sub

    ''' <summary>
    ''' Copy constructor used to save the current state so that we can restore
    ''' the original constraint when the user hits cancel.
    ''' NOTE: because of the embedded COptQuestConstraint, VariableCollection
    ''' for VariableBased constraints, and other object references, it is 
    ''' currently unsafe to add an Equals() operator because it would always
    ''' need to reassign COptQuestVariables to the cloned (new) decision variables.
    ''' </summary>
    Public Sub New(ByVal original As Constraint)
        SetEqual(original)
    End Sub
#End Region

#Region "Instance methods"
    ''' <summary>
    ''' Reads the source through its getters but writes the fields directly, so the change checks in
    ''' the setters are bypassed and Modified is copied rather than recomputed. m_New and
    ''' m_OptQuestConstraint are left as they were, which in the copy constructor means False and
    ''' Nothing.
    ''' </summary>
    Public Sub SetEqual(ByVal original As Constraint)
        m_Name = original.Name
        m_Descr = original.Description
        m_Expression = original.Expression
        m_ValidExpression = original.ValidExpression
        m_LinearExpression = original.LinearExpression
        m_VaryingBounds = original.VaryingBounds
        m_Included = original.Included
        m_Modified = original.Modified
    End Sub
#End Region

End Class
