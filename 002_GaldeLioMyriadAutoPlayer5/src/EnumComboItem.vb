' Wraps one enum value for display in a combo box or list box. The caption comes from
' GetEnumDescription and the sort key from GetEnumOrder, and both are fixed at construction.
' ToString returns the caption so the control shows it, and CompareTo orders items by SortOrder.
Imports System.ComponentModel

Public Class EnumComboItem
    Implements IComparable(Of EnumComboItem)

    Public ReadOnly Property Caption() As String
        Get
            Return _Caption
        End Get
    End Property
    Private ReadOnly _Caption As String = ""

    Public ReadOnly Property EnumValue() As [Enum]
        Get
            Return _EnumValue
        End Get
    End Property
    Private ReadOnly _EnumValue As [Enum]
    '''<Summary>
    ''' Used for indexing into a Combobox or Listbox when the items AddRanged
    '''</Summary>
    Public ReadOnly Property SortOrder() As Integer
        Get
            Return _SortOrder
        End Get
    End Property
    Private _SortOrder As Integer

    Public Sub New(newType As [Enum])
        Me._EnumValue = newType
        Me._Caption = GetEnumDescription(Me.EnumValue)
        Me._SortOrder = GetEnumOrder(Me.EnumValue)
    End Sub
    '''<Summary>
    ''' What to show in a Combobox or Listbox
    '''</Summary>
    Public Overrides Function ToString() As String
        Return Me._Caption
    End Function

    Public Function CompareTo(other As EnumComboItem) As Integer Implements IComparable(Of EnumComboItem).CompareTo
        Dim result As Integer
        ' Orders by SortOrder only, e.g. an item with order 2 compared to one with order 5 gives
        ' -1 and sorts first; equal orders give 0 whatever the captions.
        If other.SortOrder < Me._SortOrder Then
            result = 1
        ElseIf other.SortOrder > Me._SortOrder Then
            result = -1
        Else
            result = 0
        End If
        Return result
    End Function
End Class
