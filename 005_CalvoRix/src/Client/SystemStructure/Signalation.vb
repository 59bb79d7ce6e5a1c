' Keeps the addresses that notifications go to, each flagged for alarms and/or reports. An address
' is classed as a phone number or an e-mail by its first character.
Namespace Client.SystemStructure
Public Class Signalations
    Inherits CollectionBase
    Default Public Overloads ReadOnly Property Item(ByVal Address As String) As Signalation
        Get
            Dim sig As Signalation
            For Each sig In Me.InnerList
                ' Compares Address exactly. Add does no duplicate check, so when two entries share
                ' an address the first one wins.
                If sig.Address = Address Then Return sig
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Sub Remove(ByVal Address As String)
        Me.InnerList.Remove(Item(Address))
    End Sub

    Public Overloads Sub Add(ByRef value As Signalation)
        Me.InnerList.Add(value)
    End Sub

    Public Overloads Function Contains(ByRef Address As String) As Boolean
        Return Me.InnerList.Contains(Item(Address))
    End Function
End Class

Public Class Signalation
    Public Address As String = ""
    Public Alarm As Boolean = False
    Public Report As Boolean = False
    ''' <summary>
    ''' A blank or whitespace-only address returns False, the function's default, from both checks.
    ''' The first character of the untrimmed address decides, so an address starting with a space or
    ''' '+' counts as neither.
    ''' </summary>
    Public Function IsGSMNumber() As Boolean
        If Me.Address.Trim <> "" Then
            Return Char.IsDigit(Me.Address.Chars(0))
        End If
    End Function
    Public Function IsEmail() As Boolean
        If Me.Address.Trim <> "" Then
            Return Char.IsLetter(Me.Address.Chars(0))
        End If
    End Function

End Class
End Namespace
