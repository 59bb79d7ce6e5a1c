''' <summary>
''' Dialog around the libChoicer control that reports a chosen file. Path is passed on to the
''' control, but File's getter returns mFile, which is set only by the Apply button, by the
''' control's Apply event (which also closes with OK), or by No Image, which empties it.
''' </summary>
Public Class UILibraryChoicer
  Private mFile As String
  Private mPath As String
  Public Property Path() As String
    Get
      Return mPath
    End Get
    Set(ByVal Value As String)
      mPath = Value
      libChoicer.Path = mPath
    End Set
  End Property
  Public Property File() As String
    Get
      Return mFile
    End Get
    Set(ByVal Value As String)
      libChoicer.File = Value
    End Set
  End Property

  Public Sub New()
    MyBase.New()

    'Chiamata richiesta da Progettazione Windows Form.
    InitializeComponent()

  End Sub

  Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
    mFile = libChoicer.File
  End Sub

  Private Sub btnNoImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNoImage.Click
    mFile = ""
  End Sub

  Private Sub libChoicer_Apply() Handles libChoicer.Apply
    mFile = libChoicer.File
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub
End Class
