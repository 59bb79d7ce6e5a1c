Partial Public Class UINumberEntry

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Returns the box itself, so callers can read or retune its limits and value.
    ''' </summary>
    Public ReadOnly Property Number() As CalvoRixNumericLinkBox
        Get
            Number = txtNumber
        End Get
    End Property

    ''' <summary>
    ''' Caption shown left of the two-digit hex box.
    ''' </summary>
    Public Property Label() As String
        Get
            Label = mLabel.Text
        End Get
        Set(ByVal Value As String)
            mLabel.Text = Value
        End Set
    End Property
End Class
