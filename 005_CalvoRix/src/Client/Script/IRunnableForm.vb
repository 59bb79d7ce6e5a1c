' Declares what a host form must offer to callers: opening systems and pages by name, running a
' command string, tiling, closing, and invoking a delegate with or without arguments.
Namespace Client.Script
    Public Interface IRunnableForm
        Sub OpenSystem(ByVal Name As String)
        Sub OpenPage(ByVal Name As String)
        Sub Shell(ByVal Command As String)
        Sub TileHorizontal()
        Sub TileVertical()
        Sub CloseForm()
        Sub ThreadSafeInvoker(ByVal ThreadSafeCode As [Delegate], ByVal args As Object())
        Sub ThreadSafeInvoker(ByVal ThreadSafeCode As [Delegate])
    End Interface
End Namespace
