' My.Resources of CalvoRix: the project holds no resource file. The keyboard
' button image (tastiera2) is missing and stands here as a blank placeholder.
Namespace My.Resources
    Friend Module Resources
        Private mTastiera2 As System.Drawing.Bitmap

        Friend ReadOnly Property tastiera2() As System.Drawing.Bitmap
            Get
                If mTastiera2 Is Nothing Then mTastiera2 = New System.Drawing.Bitmap(32, 32)
                Return mTastiera2
            End Get
        End Property
    End Module
End Namespace
