''' <summary>
''' Holds a number suggested for one variable, keyed by VarID, plus a flag that records whether the
''' number has changed, and keeps a list of such entries. Only the Value setter raises the flag, and
''' only direct assignment to Modified clears it, so a caller can reset entries and later see which
''' ones were edited. The list accepts entries whose runtime type is exactly SuggestedValue.
''' </summary>
Public Class SuggestedValue
    Protected m_varID As Long
    Protected m_value As Double
    Protected m_modified As Boolean 'flag to indicate that this has changed since control entered suggested mode

    Public Property VarID() As Long
        Get
            Return m_varID
        End Get
        Set(ByVal Value As Long)
            m_varID = Value
        End Set
    End Property

    Public Property Value() As Double
        Get
            Return m_value
        End Get
        Set(ByVal Value As Double)
            ' Assigning the current value again leaves the flag alone, so it does not count as an
            ' edit; NaN compares unequal to everything, so assigning NaN always raises it.
            If m_value <> Value Then
                m_value = Value
                m_modified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML output; when XmlSerializer rebuilds an entry, the default constructor runs
    ''' and then the Value setter, so any stored value other than negative infinity comes back with
    ''' Modified True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Modified() As Boolean
        Get
            Return m_modified
        End Get
        Set(ByVal Value As Boolean)
            m_modified = Value
        End Set
    End Property

    Public Sub New()
        ' -1 and negative infinity mark an entry with no variable and no value yet, so the first
        ' assignment of any finite value raises Modified.
        m_varID = -1
        m_value = Double.NegativeInfinity
        m_modified = False
    End Sub

    ''' <summary>
    ''' Fields are copied directly rather than through the Value setter, so the copy keeps the
    ''' original's Modified flag instead of raising it.
    ''' </summary>
    Public Sub New(ByVal original As SuggestedValue)
        m_varID = original.VarID
        m_value = original.Value
        m_modified = original.Modified
    End Sub
End Class

Public Class SuggestedValueCollection
    Inherits CollectionBase

    Default Property Item( _
      ByVal index As Integer) As SuggestedValue
        Get
            Return CType(List(index), SuggestedValue)
        End Get
        Set(ByVal Value As SuggestedValue)
            List(index) = Value
        End Set
    End Property

    Public Function Add( _
      ByVal value As SuggestedValue) As Integer
        Return (List.Add(value))
    End Function

    Public Function IndexOf( _
      ByVal value As SuggestedValue) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert( _
      ByVal index As Integer, ByVal value As SuggestedValue)
        List.Insert(index, value)
    End Sub

    Public Sub Remove( _
      ByVal value As SuggestedValue)
        List.Remove(value)
    End Sub

    Public Function Contains( _
      ByVal value As SuggestedValue) As Boolean
        Return List.Contains(value)
    End Function

    Protected Overrides Sub OnInsert( _
      ByVal index As Integer, ByVal value As Object)
        ' Compares the exact runtime type, so instances of classes derived from SuggestedValue are
        ' rejected despite the message; the same check guards removal, replacement and validation
        ' below.
        If Not value.GetType().Equals(GetType(SuggestedValue)) Then
            Throw New ArgumentException( _
              "value must derive from type SuggestedValue.", _
              "value")
        End If
    End Sub
    Protected Overrides Sub OnRemove( _
      ByVal index As Integer, ByVal value As Object)
        If Not value.GetType().Equals(GetType(SuggestedValue)) Then
            Throw New ArgumentException( _
              "value must derive from type SuggestedValue.", _
              "value")
        End If
    End Sub
    Protected Overrides Sub OnSet( _
      ByVal index As Integer, _
      ByVal oldValue As Object, _
      ByVal newValue As Object)
        If Not newValue.GetType().Equals(GetType(SuggestedValue)) Then
            Throw New ArgumentException( _
              "newValue must derive from type SuggestedValue.", _
              "newValue")
        End If
    End Sub
    Protected Overrides Sub OnValidate( _
      ByVal value As Object)
        If Not value.GetType().Equals(GetType(SuggestedValue)) Then
            Throw New ArgumentException( _
              "value must derive from type SuggestedValue.", _
              "value")
        End If
    End Sub
End Class
