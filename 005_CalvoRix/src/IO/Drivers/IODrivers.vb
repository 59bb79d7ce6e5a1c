Imports CalvoRix.IO.Drivers

Namespace IO.Drivers
    ''' <summary>
    ''' Collezione di driver di comunicazione.
    ''' </summary>
    Public Class IODrivers
        Inherits CollectionBase

        'Rende possibile la ricerca di un driver tramite il nome
        Default Public ReadOnly Property Item(ByVal Name As String) As IIODriver
            Get
                Dim d As IIODriver
                ' Linear scan; the first driver whose Name matches is returned.
                For Each d In Me
                    If (d.Name = Name) Then Return d
                Next
                Return Nothing
            End Get
        End Property

        'Rimuove un driver
        Public Sub Remove(ByVal Name As String)
            ' Unknown names make this remove Nothing, which leaves the list unchanged.
            Me.InnerList.Remove(Item(Name))
        End Sub

        'Aggiunge un nuovo driver alla collezione
        Public Sub Add(ByRef value As IIODriver)
            ' A duplicate name is silently skipped, keeping names unique.
            If Not (Me.Contains(value.Name)) Then Me.InnerList.Add(value)
        End Sub

        'Restituisce TRUE se il driver è contenuto nella collezione
        Public Function Contains(ByRef Name As String) As Boolean
            Return Me.InnerList.Contains(Item(Name))
        End Function

    End Class

End Namespace
