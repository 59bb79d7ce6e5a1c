' Keeps page templates unique by name. Lookups scan the list in order and return Nothing when no
' name matches, Add throws TemplateAlreadyExistsException on a repeated name, and GetNewName
' proposes the first free "(n)Nuova Pagina" name.
Namespace Client.Templates

    ''' <summary>
    ''' Collezione di template di pagina
    ''' </summary>
    Public Class Templates
        Inherits System.Collections.CollectionBase

        Public Sub New()
        End Sub

        Default Public ReadOnly Property Item(ByVal Name As String) As Template
            Get
                For Each t As Template In Me
                    If t.Name = Name Then
                        Return t
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' An unknown name finds Nothing, and removing Nothing from the list changes nothing.
        ''' </summary>
        Public Sub Remove(ByVal name As String)
            InnerList.Remove(Me(name))
        End Sub

        Public Function GetNewName() As String
            Dim i As Integer
            Dim baseName As String = "Nuova Pagina"
            i = 1
            ' Counts up from 1, so with "(1)" and "(2)" taken the result is "(3)Nuova Pagina".
            Do While Me.Contains("(" & i.ToString.Trim & ")" & baseName)
                i += 1
            Loop
            Return "(" & i.ToString.Trim & ")" & baseName
        End Function

        Public Sub Add(ByRef value As Template)
            If Not Contains(value.Name) Then
                InnerList.Add(value)
            Else
                Throw New CalvoRix.Exceptions.TemplateAlreadyExistsException
            End If
        End Sub

        Public Function Contains(ByRef Name As String) As Boolean
            Return InnerList.Contains(Me(Name))
        End Function
    End Class
End Namespace
