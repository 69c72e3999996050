Namespace Controls
''' <summary>
''' Lists the sites of a Civil 3D document. The items are the site objects themselves, shown by
''' their Name.
''' </summary>
Public Class SiteComboBox
    Inherits ComboBox

    Private m_Document As Object

    Public Sub New()
        DisplayMember = "Name"
    End Sub

    ''' <summary>
    ''' Setting clears the list and, unless the value is Nothing, fills it with value.Sites.
    ''' </summary>
    Public Property Document() As Object
        Get
            Return m_Document
        End Get
        Set(ByVal value As Object)
            m_Document = value
            Items.Clear()
            If Not IsNothing(value) Then
                ComboBoxItems.AddByName(Me, value.Sites, Nothing)
            End If
        End Set
    End Property
End Class

''' <summary>
''' Lists the alignments of a site, leaving out those whose name matches a pattern in
''' FilterList. The items are the alignment objects themselves, shown by their Name.
''' </summary>
Public Class AlignmentComboBox
    Inherits ComboBox

    Private m_CurrentSite As Object
    Private ReadOnly m_FilterList As New List(Of String)

    Public Sub New()
        DisplayMember = "Name"
    End Sub

    ''' <summary>
    ''' Setting clears the list and, unless the value is Nothing, fills it with the alignments of
    ''' value.Alignments that FilterList does not exclude.
    ''' </summary>
    Public Property CurrentSite() As Object
        Get
            Return m_CurrentSite
        End Get
        Set(ByVal value As Object)
            m_CurrentSite = value
            Items.Clear()
            If Not IsNothing(value) Then
                ComboBoxItems.AddByName(Me, value.Alignments, m_FilterList)
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB Like patterns, matched case-insensitively against alignment names, e.g.
    ''' "Curb Return*". Patterns apply from the next time CurrentSite is set.
    ''' </summary>
    Public ReadOnly Property FilterList() As List(Of String)
        Get
            Return m_FilterList
        End Get
    End Property
End Class

''' <summary>
''' Lists the profiles of an alignment. The items are the profile objects themselves, shown by
''' their Name.
''' </summary>
Public Class ProfileComboBox
    Inherits ComboBox

    Private m_Alignment As Object

    Public Sub New()
        DisplayMember = "Name"
    End Sub

    ''' <summary>
    ''' Setting clears the list and, unless the value is Nothing, fills it with value.Profiles.
    ''' </summary>
    Public Property Alignment() As Object
        Get
            Return m_Alignment
        End Get
        Set(ByVal value As Object)
            m_Alignment = value
            Items.Clear()
            If Not IsNothing(value) Then
                ComboBoxItems.AddByName(Me, value.Profiles, Nothing)
            End If
        End Set
    End Property
End Class

''' <summary>
''' Adds late-bound host objects to a combo box in order of their Name.
''' </summary>
Friend Module ComboBoxItems

    ''' <summary>
    ''' The items are added already sorted by Name, compared with String.Compare as both combo
    ''' box implementations do. Mono's ComboBox sorts a Sorted list by the items' ToString, not
    ''' by the DisplayMember text, and only places each new item before the first existing item
    ''' that compares greater; host objects whose ToString is the type name all compare equal
    ''' there, so they keep this order. The .NET Framework ComboBox sorts by the displayed Name,
    ''' which gives the same order.
    ''' </summary>
    Friend Sub AddByName(ByVal combo As ComboBox, ByVal collection As Object, ByVal filters As List(Of String))
        Dim list As New List(Of Object)
        Dim item As Object
        For Each item In collection
            If Not IsFiltered(item.Name, filters) Then
                list.Add(item)
            End If
        Next
        list.Sort(AddressOf CompareNames)
        For Each item In list
            combo.Items.Add(item)
        Next
    End Sub

    Private Function IsFiltered(ByVal name As String, ByVal filters As List(Of String)) As Boolean
        If IsNothing(filters) Then
            Return False
        End If
        Dim pattern As String
        For Each pattern In filters
            If UCase(name) Like UCase(pattern) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Function CompareNames(ByVal x As Object, ByVal y As Object) As Integer
        Return String.Compare(CStr(x.Name), CStr(y.Name))
    End Function
End Module
End Namespace
