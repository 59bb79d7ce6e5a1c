Namespace CalvoRix
    Public Class FormsTests
        ''' <summary>Every window of the library builds from its designer code and resources (images are blank placeholders).</summary>
        <Fact>
        Public Sub EveryFormOfTheLibraryBuildsItsWindow()
            Dim Failed As New List(Of String), Built As Integer
            For Each t As Type In GetType(Global.CalvoRix.Client.ClientEngine).Assembly.GetTypes()
                If Not t.IsSubclassOf(GetType(Form)) OrElse t.IsAbstract OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
                Try
                    Using f As Form = CType(Activator.CreateInstance(t), Form)
                        f.CreateControl()
                        Built += 1
                    End Using
                Catch ex As Exception
                    Failed.Add(t.Name & ": " & If(ex.InnerException, ex).Message)
                End Try
            Next
            Assert.Empty(Failed)
            Assert.True(Built > 20, Built & " forms")
        End Sub

        ''' <summary>The event log window on a data server folder with no events yet (a fresh install) opens with an empty list.</summary>
        <Fact>
        Public Sub EventLogOpensOnAFolderWithNoEventsYet()
            Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dir)
            Using Log As New Global.CalvoRix.Common.UserInterfaces.UIEvents
                Log.StoreFile = Dir & "\" & Global.CalvoRix.Common.Resources.FileResources.FileName(Global.CalvoRix.Common.Resources.FileResources.FileNames.EventsFile)
                Assert.Empty(CType(Log.Controls.Find("lswEvents", True)(0), ListView).Items)
            End Using
        End Sub
    End Class
End Namespace
