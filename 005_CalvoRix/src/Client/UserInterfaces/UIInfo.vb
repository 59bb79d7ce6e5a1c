' Fills the two labels of an information dialog when the form loads, using the registered name,
' registration date and client and point limits read from Access.License.
Namespace Client.UserInterfaces
Public Class UIInfo

#Region " Form Methods "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Form Events "

    Private Sub UIInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblRegistered.Text = "Registrata da " & Access.License.Registername & " il " & CType(Access.License.RegisterDate, String)
        ' Both limits are shown through ToString. For example, 3 clients and 500 tags give "Tipo
        ' di licenza: 3 HMI Clients, 500 punti".
        lblLicense.Text = ("Tipo di licenza: " & Access.License.MaxClients.ToString & " HMI Clients, " & Access.License.MaxTags.ToString & " punti")
    End Sub

#End Region

End Class
End Namespace
