' Models a screen page as a named set of icons, and Pages as the ordered collection of them. A
' page can hand one Tags collection to all its icons, list the distinct tag names its icons read
' from, and dispose its icons. Pages looks names up ignoring case and rejects duplicate names on
' Add. It treats its first entry as the home page and lets an entry move one place up or down.
Imports System.Collections.Specialized
Imports CalvoRix.Client.Serializer
Imports CalvoRix.Exceptions
Imports CalvoRix.Client.Access
Imports CalvoRix.Common.Network

Namespace Client.SystemStructure
#Region "Page"
Public Class Page
    Implements IDisposable

#Region "Data"
    Public Name As String
    Public Description As String
    Public BackgroundImageURL As String
    Public Icons As Icons
    Public RunTimeVisible As Boolean = True
    Public PasswordRequired As Boolean = False
    Public CloseWhenOpen As Boolean = True
    Public AdaptSize As Boolean = False
    Public AdaptToScreenResolution As Boolean = False
    Public LevelOfLogin As CalvoRix.Client.Access.Security.LevelOfSecurity = CalvoRix.Client.Access.Security.LevelOfSecurity.MaxAuthorizzation

    Public Sub New()
        Icons = New Icons()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Every icon receives the same Tags reference, so all icons on the page resolve tags from one
    ''' shared collection.
    ''' </summary>
    Public Sub LinkTagsToIcons(ByRef Tags As Tags)
        Dim icon As Icon
        For Each icon In Icons
            icon.Tags = Tags
        Next
    End Sub

    ''' <summary>
    ''' Duplicates are dropped, so a tag read by several icons appears once, in first-seen order.
    ''' </summary>
    Public Function GetTags() As StringCollection
        Dim col As New StringCollection()
        Dim Icon As Icon
        Dim i As String
        For Each Icon In Icons
            For Each i In Icon.SourceTags
                If Not col.Contains(i) Then col.Add(i)
            Next
        Next
        Return col
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim icon As Icon
        For Each icon In Icons
            icon.Dispose()
        Next
        GC.Collect()
    End Sub

#End Region

End Class
#End Region

#Region "Pages"
Public Class Pages
    Inherits CollectionBase
    Public ParentSystem As System

    ''' <summary>
    ''' A page that is already first, or is not in the list, stays where it is; otherwise it swaps
    ''' places with its predecessor.
    ''' </summary>
    Public Sub MoveUp(ByVal page As Page)
        Dim index As Integer
        index = Me.InnerList.IndexOf(page)
        If index > 0 Then
            InnerList.Remove(page)
            InnerList.Insert(index - 1, page)
        End If
    End Sub

    Public Sub MoveDown(ByVal page As Page)
        Dim index As Integer
        index = Me.InnerList.IndexOf(page)
        ' The last page is left in place.
        If index < InnerList.Count - 1 Then
            InnerList.Remove(page)
            InnerList.Insert(index + 1, page)
        End If
    End Sub

    ''' <summary>
    ''' Both names are uppercased before comparing, so "Home" finds "HOME". The result is Nothing
    ''' when no page matches.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As Page
        Get
            Dim page As Page
            For Each page In InnerList
                If page.Name.ToUpper() = Name.ToUpper Then Return page
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Sub Remove(ByVal name As String)
        ' An unknown name gives Nothing from Item, and removing Nothing leaves the list unchanged.
        Me.InnerList.Remove(Item(name))
    End Sub

    ''' <summary>
    ''' Tries "(1)Nuova Pagina", then "(2)Nuova Pagina" and so on, and returns the first name no
    ''' page already has.
    ''' </summary>
    Public Function GetNewName() As String
        Dim i As Integer
        Dim DefaultName As String = "Nuova Pagina"
        i = 1
        While Me.Contains("(" + (i.ToString()).Trim() + ")" + DefaultName)
            i += 1
        End While
        Return "(" + (i.ToString()).Trim() + ")" + DefaultName
    End Function

    ''' <summary>
    ''' The home page is whichever page is first in the list; with no pages the result is an empty
    ''' string.
    ''' </summary>
    Public Function GetHome() As String
        Dim Home As String = ""
        If Me.InnerList.Count > 0 Then
            Home = (CType(InnerList(0), Page)).Name
        End If
        Return Home
    End Function

    Public Overloads Sub Add(ByRef value As Page)
        If Not Me.Contains(value.Name) Then
            InnerList.Add(value)
        Else
            Throw New PageAlreadyExistsException()
        End If
    End Sub

    ''' <summary>
    ''' Goes through the case-insensitive Item lookup, so Add also rejects a name that differs only
    ''' in case from an existing one.
    ''' </summary>
    Public Overloads Function Contains(ByRef Name As String) As Boolean
        Return Me.InnerList.Contains(Item(Name))
    End Function
End Class
#End Region

End Namespace
