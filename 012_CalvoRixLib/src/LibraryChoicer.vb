' Shows a picture library as tabs of thumbnails. Setting Path makes one tab per subfolder, sorted
' by name. Selecting a tab or resizing rebuilds the panel with a titled thumbnail for each .bmp,
' .wmf, .jpg, .gif or .sym file in that subfolder. Clicking a thumbnail marks it and stores its
' "folder\file" choice in File, and a double click does the same and then raises Apply. Setting
' File from code searches the folders for a match, switches to its tab and marks it, so Path must
' be set before File.
Option Explicit On 
Option Strict On

Imports System.IO

Public Class LibraryChoicer

#Region " Variables "
    Private mPath As String
    Private mFile As String
#End Region

#Region " Class "
    ''' <summary>
    ''' A thumbnail that remembers its file name and paints a translucent dark overlay over itself
    ''' while Selected; whoever changes Selected must call Invalidate for the overlay to appear or
    ''' vanish.
    ''' </summary>
    Private Class MyPic
        Inherits PictureBox
        Public File As String
        Public Selected As Boolean
        Private Sub MyPic_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
            If Selected Then
                ' An alpha of 70 out of 255 keeps the image visible through the grey.
                Dim SelectionColor As Color = Color.FromArgb(70, 60, 60, 60)
                Dim SelectionBrush As New SolidBrush(SelectionColor)
                Try
                    e.Graphics.FillRectangle(SelectionBrush, _
                                             New Rectangle(0, 0, Size.Width, Size.Height))
                Finally
                    SelectionBrush.Dispose()
                End Try
            End If
        End Sub
    End Class
#End Region

#Region " Event "
    Public Event Apply()

#End Region

#Region " Properties "
    Public Property File() As String
        Get
            Return mFile
        End Get
        Set(ByVal Value As String)
            ' Matching ignores case, so "animals\CAT.bmp" finds cat.bmp in a tab named Animals,
            ' but the file must exist on disk. Setting SelectedTab to a different tab raises
            ' SelectedIndexChanged, which rebuilds the thumbnails before the inner loop marks the
            ' match. A value with no match leaves mFile unchanged.
            If Value Is Nothing Then Exit Property
            For Each MyPage As TabPage In tab.TabPages
                Dim dir As New DirectoryInfo(mPath & "\" & MyPage.Text)
                If dir.Exists Then
                    For Each FI As FileInfo In dir.GetFiles
                        ' The extension test is case-sensitive, so a file ending in .JPG is not
                        ' listed or matched.
                        If FI.Extension = ".bmp" Or FI.Extension = ".wmf" Or FI.Extension = ".jpg" _
                         Or FI.Extension = ".gif" Or FI.Extension = ".sym" Then
                            If (MyPage.Text & "\" & FI.Name).ToUpper = Value.ToUpper Then
                                tab.SelectedTab = MyPage
                                For Each MyCont As Control In panImages.Controls
                                    If TypeName(MyCont) = "MyPic" Then
                                        Dim p As MyPic = DirectCast(MyCont, MyPic)
                                        If CStr(MyPage.Text & "\" & p.File).ToUpper = Value.ToUpper Then
                                            p.Selected = True
                                            mFile = MyPage.Text & "\" & p.File
                                            p.Invalidate()
                                            p.Select()
                                        Else
                                            p.Selected = False
                                            p.Invalidate()
                                        End If
                                    End If
                                Next
                                Exit Property
                            End If
                        End If
                    Next
                End If
            Next
        End Set
    End Property
    ReadOnly Property Image() As Image
        Get
        End Get
    End Property
    Public Property Path() As String
        Get
            Return mPath
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then Exit Property
            If Value = "" Then Exit Property
            Dim MyDir As New DirectoryInfo(Value)
            ' A missing folder is ignored and leaves the previous path and tabs in place.
            If Not MyDir.Exists Then Exit Property
            mPath = Value

            tab.TabPages.Clear()
            Dim subDirs As DirectoryInfo() = MyDir.GetDirectories
            ' With no subfolders the upper bound is -1, which gives an empty array, so no tabs are
            ' added and TabCount stays 0.
            Dim NameDir(subDirs.Length - 1) As String
            Dim i As Int32 = 0
            For Each dir As DirectoryInfo In subDirs
                NameDir(i) = dir.Name
                i += 1
            Next
            Array.Sort(NameDir)
            For Each s As String In NameDir
                Dim MyPage As New TabPage(s)
                tab.TabPages.Add(MyPage)
            Next
            If tab.TabCount > 0 Then
                tab.SelectedIndex = 0
                ' Called directly because the index may already be 0 after the pages are rebuilt,
                ' in which case no SelectedIndexChanged is raised and the first page would stay
                ' empty.
                SelectPage(tab.TabPages(0))
            End If
        End Set
    End Property

#End Region

#Region " Methods "
    Private Sub SelectPage(ByVal tabpage As TabPage)
        If tabpage Is Nothing Then Exit Sub
        Dim OldIndex As Integer
        ' Runs backwards because disposing a control removes it from panImages.Controls. Each
        ' thumbnail's image is disposed first, which frees the memory and releases any file still
        ' held open.
        For OldIndex = panImages.Controls.Count - 1 To 0 Step -1
            Dim OldCont As Control = panImages.Controls(OldIndex)
            If TypeName(OldCont) = "MyPic" Then
                Dim OldImage As Image = DirectCast(OldCont, MyPic).Image
                DirectCast(OldCont, MyPic).Image = Nothing
                If Not OldImage Is Nothing Then OldImage.Dispose()
            End If
            OldCont.Dispose()
        Next
        panImages.Controls.Clear()
        GC.Collect()
        If tabpage.Text = "" Then Exit Sub
        ' The no-image tab clears the choice and shows an empty panel.
        If tabpage Is tabNoImage Then
            mFile = ""
            panImages.BackColor = SystemColors.Control
        Else
            panImages.BackColor = Color.White
            Dim MyDirS As New DirectoryInfo(mPath & "\" & tab.SelectedTab.Text)
            If Not MyDirS.Exists Then Exit Sub
            Dim DimPic As Size = panImages.ClientSize
            Dim x As Integer = 0
            Dim y As Integer = 0
            ' Four cells fit in each row: with a client width of 400, each cell is 100 pixels and
            ' large images shrink to fit 95.
            Dim Dimensione As Integer = DimPic.Width \ 4
            Dim MaxDim As Integer = Dimensione - 5

            For Each fi As FileInfo In MyDirS.GetFiles
                If fi.Extension = ".bmp" Or fi.Extension = ".wmf" Or fi.Extension = ".jpg" _
                 Or fi.Extension = ".gif" Or fi.Extension = ".sym" Then
                    Dim MyThumbs As New MyPic

                    Dim MyLabel As New Label
                    ' Drops the last four characters, the dot and a three-letter extension, so
                    ' "cat.bmp" is labelled "cat".
                    MyLabel.Text = fi.Name.Substring(0, fi.Name.Length - 4)
                    MyLabel.Size = New Size(Dimensione, 25)
                    MyLabel.Location = New Point(x, y)
                    MyLabel.TextAlign = ContentAlignment.MiddleCenter
                    MyLabel.BorderStyle = BorderStyle.FixedSingle
                    MyLabel.ForeColor = Color.White
                    MyLabel.BackColor = Color.DarkBlue

                    MyThumbs.File = fi.Name
                    MyThumbs.Size = New Size(Dimensione, Dimensione)
                    MyThumbs.BorderStyle = BorderStyle.FixedSingle
                    Dim PicTemp As Image
                    Try
                        PicTemp = Image.FromFile(fi.FullName)
                    Catch ex As OutOfMemoryException
                        PicTemp = New Bitmap(10, 10)
                        MyLabel.ForeColor = Color.Red
                        GC.Collect()
                    End Try
                    MyThumbs.SizeMode = PictureBoxSizeMode.CenterImage
                    ' Keeps the aspect ratio: a 400 by 200 image in 100-pixel cells becomes 95 by
                    ' 47 (95*200\400). Images no larger than the cell are shown centred at their
                    ' own size.
                    If PicTemp.Width > Dimensione Or PicTemp.Height > Dimensione Then
                        Dim NewWidth As Integer
                        Dim NewHeight As Integer
                        If PicTemp.Width > PicTemp.Height Then
                            NewWidth = MaxDim
                            NewHeight = (NewWidth * PicTemp.Height) \ PicTemp.Width
                        Else
                            NewHeight = MaxDim
                            NewWidth = (NewHeight * PicTemp.Width) \ PicTemp.Height
                        End If
                        MyThumbs.Image = PicTemp.GetThumbnailImage(NewWidth, NewHeight, Nothing, Nothing)
                        PicTemp.Dispose()
                    Else
                        MyThumbs.Image = PicTemp
                    End If
                    ' Sits just under its label, overlapping by one pixel so the two borders
                    ' merge.
                    MyThumbs.Location = New Point(x, y + MyLabel.Height - 1)
                    MyThumbs.Tag = tab.SelectedTab.Text & "\" & fi.Name
                    AddHandler MyThumbs.Click, AddressOf ClickOnImage
                    AddHandler MyThumbs.DoubleClick, AddressOf DoubleClickOnImage
                    panImages.Controls.Add(MyThumbs)
                    panImages.Controls.Add(MyLabel)
                    ' Cells step by Dimensione-1 so neighbouring borders overlap. With width 400,
                    ' x runs 0, 99, 198, 297, then 396+99 exceeds 400 and the row wraps. Each new
                    ' row is 99+24 pixels lower.
                    x += Dimensione - 1
                    If x + Dimensione - 1 > panImages.Width Then
                        x = 0
                        y += Dimensione - 1 + MyLabel.Height - 1
                    End If
                End If
            Next
        End If
    End Sub

#End Region

#Region " Events "
    Private Sub tab_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tab.SelectedIndexChanged
        SelectPage(tab.SelectedTab)
    End Sub
    Private Sub DoubleClickOnImage(ByVal sender As Object, ByVal e As EventArgs)
        ' Selection runs first so File already holds the choice when Apply handlers read it.
        ClickOnImage(sender, e)
        RaiseEvent Apply()
    End Sub
    Private Sub ClickOnImage(ByVal sender As Object, ByVal e As EventArgs)
        ' Clears every mark before marking the sender, so at most one thumbnail shows as selected.
        ' Only thumbnails get this handler, so sender is always a MyPic.
        For Each MyCont As Control In panImages.Controls
            If TypeName(MyCont) = "MyPic" Then
                Dim p As MyPic = DirectCast(MyCont, MyPic)
                p.Selected = False
                p.Invalidate()
            End If
        Next
        ' A click sets the choice, built from the current tab and the clicked thumbnail's
        ' file name.
        mFile = tab.SelectedTab.Text & "\" & DirectCast(sender, MyPic).File
        DirectCast(sender, MyPic).Selected = True
        DirectCast(sender, MyPic).Invalidate()
    End Sub
    Private Sub LibraryChoicer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Rebuilding on resize makes the cell size follow the new width, and reloads every image
        ' from disk.
        SelectPage(tab.SelectedTab)
    End Sub
#End Region

End Class
