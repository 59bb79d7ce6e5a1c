' Supplies fixed Italian interface strings and the saved-chart file extension, both looked up by
' enum value.
Imports System

Public Class LibStringResources

    Public enum StringNames
        Save
        Open
        GraphFile
        Logic0
        Logic1
    End Enum    
    Public enum Extensions
        GraphFile
    End Enum


    ''' <summary>
    ''' Each StringNames member maps to one literal, and any value outside the enum returns an empty
    ''' string.
    ''' </summary>
    Public Shared Function StringName(ByVal index As StringNames) As String
        Select Case index
            Case StringNames.Logic0
                Return "0 Logico"
            Case StringNames.Logic1
                Return "1 Logico"
            Case StringNames.Save
                Return "Salvataggio Grafico"
            Case StringNames.Open
                Return "Carica Grafico"
            Case StringNames.GraphFile
                Return "File grafico CalvoRix.NET"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The extension is returned with its leading dot, ".xls", and any unlisted value returns an
    ''' empty string.
    ''' </summary>
    Public Shared Function GetExtensions(ByVal index As Extensions) As String
        Select Case index
            
            Case Extensions.GraphFile
                Return ".xls"
            Case Else
                Return ""
        End Select
    End Function
End Class
