Namespace Client.UserInterfaces

Partial Public Class UIRunTimeModuloIconProperties
    Inherits UIRunTimeIconProperties

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimeModuloIconProperties))
        Me.panButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'iml
        '
        Global.CalvoRix.Utility.BlankImages.Fill(Me.iml)
        Me.iml.Images.SetKeyName(0, "")
        Me.iml.Images.SetKeyName(1, "")
        Me.iml.Images.SetKeyName(2, "")
        Me.iml.Images.SetKeyName(3, "")
        Me.iml.Images.SetKeyName(4, "")
        Me.iml.Images.SetKeyName(5, "")
        Me.iml.Images.SetKeyName(6, "")
        Me.iml.Images.SetKeyName(7, "")
        Me.iml.Images.SetKeyName(8, "")
        '
        'btnWrite
        '
        Me.btnWrite.Visible = False
        '
        'btnReset
        '
        Me.btnReset.Visible = True
        '
        'panButtons
        '
        Me.panButtons.Location = New System.Drawing.Point(0, 346)
        '
        'UIRunTimeModuloIconProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(347, 389)
        Me.Name = "UIRunTimeModuloIconProperties"
        Me.panButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

End Namespace
