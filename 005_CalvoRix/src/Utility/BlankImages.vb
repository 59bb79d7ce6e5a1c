' Blank placeholders for the images of the forms' image lists: the project holds none of them, and
' an ImageListStreamer cannot be made here. The lists are indexed by enums, so blank images of
' enough count stand in for them.
Namespace Utility
    Friend Module BlankImages
        Friend Sub Fill(ByVal List As ImageList)
            For i As Integer = 1 To 32
                List.Images.Add(New Bitmap(List.ImageSize.Width, List.ImageSize.Height))
            Next
        End Sub
    End Module
End Namespace
