Imports System.Reflection
Imports CalvoRix.Lib

Namespace CalvoRixLib
    Public Class DialogsTests
        Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

        Private Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal args As EventArgs)
            target.GetType().GetMethod(method, Hidden Or BindingFlags.Public).Invoke(target, New Object() {args})
        End Sub

        Private Shared Function Find(ByVal parent As Control, ByVal name As String) As Control
            Return parent.Controls.Find(name, True)(0)
        End Function

        <Fact>
        Public Sub LibraryChoicerPicksTheDoubleClickedSymbol()
            Dim root As String = Path.Combine(Path.GetTempPath(), "calvorix_lib_" & Guid.NewGuid().ToString("N"))
            For Each folder As String In {"Pumps", "Valves"}
                Directory.CreateDirectory(Path.Combine(root, folder))
                Using b As New Bitmap(8, 8)
                    b.Save(Path.Combine(root, folder, folder.Substring(0, 1).ToLower() & "1.bmp"), Imaging.ImageFormat.Bmp)
                End Using
            Next
            Using dlg As New UILibraryChoicer
                dlg.Show()
                dlg.Path = root
                dlg.File = "Valves\v1.bmp"
                Dim pic As Control = Nothing
                For Each c As Control In Find(dlg, "panImages").Controls
                    If TypeOf c Is PictureBox Then pic = c
                Next
                Raise(pic, "OnDoubleClick", EventArgs.Empty)
                Assert.Equal(DialogResult.OK, dlg.DialogResult)
                Assert.Equal("Valves\v1.bmp", dlg.File)
            End Using
            Directory.Delete(root, True)
        End Sub

        <Fact>
        Public Sub LibraryChoicerAppliesThePreselectedSymbol()
            Dim root As String = Path.Combine(Path.GetTempPath(), "calvorix_lib_" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Path.Combine(root, "Pumps"))
            Using b As New Bitmap(8, 8)
                b.Save(Path.Combine(root, "Pumps", "p1.bmp"), Imaging.ImageFormat.Bmp)
            End Using
            Using dlg As New UILibraryChoicer
                dlg.Show()
                dlg.Path = root
                dlg.File = "Pumps\p1.bmp"
                Raise(Find(dlg, "btnApply"), "OnClick", EventArgs.Empty)
                Assert.Equal("Pumps\p1.bmp", dlg.File)
            End Using
            Directory.Delete(root, True)
        End Sub

        <Fact>
        Public Sub ChartOptionsDialogChangesTheChart()
            Dim chart As New TYChart With {.DefaultXTimeSpan = TimeSpan.FromMinutes(5)}
            Dim t As New Track
            chart.AddTrack(t)
            chart.AddPoint(t, Date.Today, 10)
            chart.AddPoint(t, Date.Today.AddMinutes(1), 20)
            Dim timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms
                                           If TypeOf f Is UIChartOptions Then
                                               timer.Stop()
                                               Dim o As UIChartOptions = CType(f, UIChartOptions)
                                               o.txtMaxY.Value = 50
                                               o.colBackground.SelectedColor = Color.Navy
                                               CType(Find(o, "btnOk"), Button).PerformClick()
                                               Exit For
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            Dim tlb As ToolBar = CType(GetType(Chart).GetProperty("tlb", Hidden).GetValue(chart), ToolBar)
            Dim button As ToolBarButton = CType(GetType(Chart).GetProperty("tlbOptions", Hidden).GetValue(chart), ToolBarButton)
            Raise(tlb, "OnButtonClick", New ToolBarButtonClickEventArgs(button))
            Assert.Equal(50.0, chart.DefaultMaxY)
            Assert.Equal(Color.Navy.ToArgb(), chart.GraphBackColor.ToArgb())
        End Sub

        <Fact>
        Public Sub NumberEntryTakesTypedDigits()
            Using dlg As New UINumberEntry
                dlg.Number.Filter = CalvoRixNumericLinkBox.AcceptFilter.Base10
                dlg.Number.MinValue = 1
                dlg.Number.MaxValue = 255
                dlg.Number.Digits = 3
                dlg.Number.Value = 1
                dlg.Show()
                dlg.Number.SelectionStart = 0
                For Each k As Keys In {Keys.D0, Keys.D4, Keys.D2}
                    Raise(dlg.Number, "OnKeyDown", New KeyEventArgs(k))
                Next
                Assert.Equal(42L, dlg.Number.Value)
                CType(Find(dlg, "btnOK"), Button).PerformClick()
                Assert.Equal(DialogResult.OK, dlg.DialogResult)
            End Using
        End Sub
    End Class
End Namespace
