''' <summary>
''' A colour swatch: a click opens the colour dialog and the chosen colour becomes SelectedColor.
''' </summary>
Public Class ColorChoicer
    Inherits UserControl

    Private WithEvents btn As New Button

    Public Sub New()
        btn.Dock = DockStyle.Fill
        btn.FlatStyle = FlatStyle.Flat
        Controls.Add(btn)
    End Sub

    Public Property SelectedColor() As Color
        Get
            Return btn.BackColor
        End Get
        Set(ByVal Value As Color)
            btn.BackColor = Value
        End Set
    End Property

    Private Sub btn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn.Click
        Using dlg As New ColorDialog
            dlg.Color = SelectedColor
            If dlg.ShowDialog(Me) = DialogResult.OK Then SelectedColor = dlg.Color
        End Using
    End Sub
End Class

''' <summary>
''' Shows the name and size of SelectedFont; a click opens the font dialog.
''' </summary>
Public Class FontChoicer
    Inherits UserControl

    Private WithEvents btn As New Button
    Private mFont As Font

    Public Sub New()
        btn.Dock = DockStyle.Fill
        btn.TextAlign = ContentAlignment.MiddleLeft
        Controls.Add(btn)
    End Sub

    Public Property SelectedFont() As Font
        Get
            Return mFont
        End Get
        Set(ByVal Value As Font)
            mFont = Value
            If Value Is Nothing Then
                btn.Text = ""
            Else
                btn.Text = Value.Name & ", " & Value.SizeInPoints.ToString("0.#") & " pt"
            End If
        End Set
    End Property

    Private Sub btn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn.Click
        Using dlg As New FontDialog
            If mFont IsNot Nothing Then dlg.Font = mFont
            If dlg.ShowDialog(Me) = DialogResult.OK Then SelectedFont = dlg.Font
        End Using
    End Sub
End Class

''' <summary>
''' Shows the image File ("folder\filename" under Path); a click opens the symbol library
''' (UILibraryChoicer) on Path to pick another one or none.
''' </summary>
Public Class ImageChoicer
    Inherits UserControl

    Private WithEvents pic As New PictureBox
    Private mFile As String = ""
    Private mPath As String

    Public Sub New()
        pic.Dock = DockStyle.Fill
        pic.SizeMode = PictureBoxSizeMode.Zoom
        pic.BorderStyle = BorderStyle.FixedSingle
        pic.Cursor = Cursors.Hand
        Controls.Add(pic)
    End Sub

    Public Property Path() As String
        Get
            Return mPath
        End Get
        Set(ByVal Value As String)
            mPath = Value
            ShowImage()
        End Set
    End Property

    Public Property File() As String
        Get
            Return mFile
        End Get
        Set(ByVal Value As String)
            mFile = Value
            ShowImage()
        End Set
    End Property

    Private Sub ShowImage()
        If pic.Image IsNot Nothing Then pic.Image.Dispose()
        pic.Image = Nothing
        If mPath Is Nothing OrElse mFile Is Nothing OrElse mFile = "" Then Exit Sub
        Dim f As String = System.IO.Path.Combine(mPath, mFile.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
        If Not System.IO.File.Exists(f) Then Exit Sub
        ' The file is read into memory so it stays free for the library.
        Using s As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(f))
            pic.Image = New Bitmap(Image.FromStream(s))
        End Using
    End Sub

    Private Sub pic_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pic.Click
        Using dlg As New UILibraryChoicer
            dlg.Path = mPath
            dlg.File = mFile
            If dlg.ShowDialog(Me) = DialogResult.OK Then File = dlg.File
        End Using
    End Sub
End Class
