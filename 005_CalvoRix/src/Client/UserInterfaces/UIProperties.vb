' Provides a base dialog whose buttons adapt to a create, modify or view mode chosen when the
' dialog is shown. The ShowDialog overload stores that mode in mOperation through one of the
' InitTo routines and then opens the form modally. A later OK click reads the stored mode, calls
' the common Ok hook, and then calls the hook for that mode. All hooks are empty here, so derived
' forms override them to supply the actual behaviour.
Option Strict On
Namespace Client.UserInterfaces
Public Class UIProperties

    Public Enum OperationType As Integer
        ModifyOperation = 0
        CreateOperation = 1
        ViewOperation = 2
    End Enum

    ''' <summary>
    ''' Holds the mode set by the last ShowDialog overload. If the plain ShowDialog is used instead,
    ''' this keeps its default of 0 (ModifyOperation) and the buttons keep their designer
    ''' visibility.
    ''' </summary>
    Protected mOperation As OperationType

#Region " Form Methods "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' A value outside the three cases skips initialization, so the previous mode and button
    ''' visibility remain.
    ''' </summary>
    Public Overridable Overloads Function ShowDialog(ByRef owner As IWin32Window, ByVal Operation As OperationType) As DialogResult
        Select Case Operation
            Case OperationType.CreateOperation
                InitToCreate()
            Case OperationType.ModifyOperation
                InitToModify()
            Case OperationType.ViewOperation
                InitToView()
        End Select
        Return ShowDialog(owner)
    End Function

#End Region

#Region " Form Public Procedures "

    '************************************
    '
    '       Initialize Window to Create
    '
    '***********************************
    Protected Sub InitToCreate()
        mOperation = OperationType.CreateOperation

        btnCancel.Visible = True
        btnOk.Visible = True
    End Sub
    '************************************
    '
    '       Initialize Window to Modify
    '
    '***********************************
    Protected Sub InitToModify()
        mOperation = OperationType.ModifyOperation
        btnCancel.Visible = True
        btnOk.Visible = True
    End Sub
    '************************************
    '
    '       Initialize Window to View
    '
    '***********************************
    Protected Sub InitToView()
        mOperation = OperationType.ViewOperation

        ' In view mode only OK is offered, so the Cancel hook cannot be reached from the button.
        btnCancel.Visible = False
        btnOk.Visible = True
    End Sub

#End Region

#Region " Form Events "

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ' Ok runs before the mode-specific hook in every case, which lets a subclass put shared
        ' work first. This handler does not set DialogResult itself.
        Select Case mOperation
            Case OperationType.CreateOperation
                Ok()
                CreateOk()
            Case OperationType.ModifyOperation
                Ok()
                ModifyOk()
            Case OperationType.ViewOperation
                Ok()
                ViewOk()
        End Select
    End Sub
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Cancel()
        ' Setting DialogResult after the Cancel hook closes the modal dialog and makes ShowDialog
        ' return Cancel.
        Me.DialogResult = DialogResult.Cancel
    End Sub

#End Region

#Region " Form Protected Methods "

    Protected Overridable Sub Ok()
    End Sub

    Protected Overridable Sub Cancel()
    End Sub

    Protected Overridable Sub CreateOk()
    End Sub
    Protected Overridable Sub ModifyOk()
    End Sub
    Protected Overridable Sub ViewOk()
    End Sub

#End Region

End Class
End Namespace
