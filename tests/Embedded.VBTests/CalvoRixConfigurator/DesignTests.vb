Imports CalvoRix.Client
Imports CalvoRix.Client.UserInterfaces

Namespace CalvoRixConfigurator
    Public Class DesignTests
        ''' <summary>Answers the next modal dialog of type T: Fill sets its fields, then the button named Button (else its accept button) is clicked.</summary>
        Friend Shared Sub Answer(Of T As Form)(ByVal Fill As Action(Of T), Optional ByVal Button As String = Nothing)
            Dim Timer As New Timer With {.Interval = 50}
            AddHandler Timer.Tick, Sub()
                                       Dim Dialog As T = Application.OpenForms.OfType(Of T)().LastOrDefault(Function(x) x.Modal AndAlso x.Visible AndAlso Not x.IsDisposed)
                                       If Dialog Is Nothing Then Exit Sub
                                       Timer.Stop()
                                       Fill(Dialog)
                                       CType(If(Button Is Nothing, Dialog.AcceptButton, Dialog.Controls.Find(Button, True)(0)), IButtonControl).PerformClick()
                                   End Sub
            Timer.Start()
        End Sub

        Friend Shared Function Find(Of T As Control)(ByVal f As Control, ByVal Name As String) As T
            Return CType(f.Controls.Find(Name, True)(0), T)
        End Function

        ''' <summary>A designer field of a form (Friend in the library).</summary>
        Friend Shared Function Field(Of T)(ByVal f As Object, ByVal Name As String) As T
            Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
            Dim p As Reflection.PropertyInfo = f.GetType().GetProperty(Name, Flags)
            Return CType(If(p IsNot Nothing, p.GetValue(f), f.GetType().GetField(Name, Flags).GetValue(f)), T)
        End Function

        Friend Shared Function Descendants(ByVal c As Control) As IEnumerable(Of Control)
            Return c.Controls.Cast(Of Control)().SelectMany(Function(x) New Control() {x}.Concat(Descendants(x)))
        End Function

        <Fact>
        Public Sub TagsOfEachKindAreAddedAndEditedThroughTheTagsList()
            ClientEngine.OpenSystem = New SystemStructure.System With {.Name = "Tags"}
            Dim List As New UITagsList With {.Tags = ClientEngine.OpenSystem.Tags}
            List.Show()
            Dim Menus As MenuItem() = {"NumericTag", "DigitalTag", "PICPID", "ExpPID", "PICRegOnOff", "ExpRegOnOff", "PICCompensator", "PICClock",
                "ExpClock", "PICOnOffProgram", "ExpOnOffProgram", "DataLogger", "TagFormula", "PICTimeTag"}.Select(Function(x) Field(Of MenuItem)(List, "mnuAdd" & x)).ToArray()
            For i As Integer = 0 To Menus.Length - 1
                Dim n As Integer = i
                Answer(Of UITagProperties)(Sub(f) Find(Of TextBox)(f, "txtName").Text = "T" & n, "btnApply")
                Menus(i).PerformClick()
            Next
            Assert.Equal(Menus.Length, ClientEngine.OpenSystem.Tags.Count)
            Assert.IsType(Of SystemStructure.EXPPIDTag)(ClientEngine.OpenSystem.Tags("T3"))
            Assert.IsType(Of SystemStructure.DataLoggerTag)(ClientEngine.OpenSystem.Tags("T11"))

            Field(Of ListView)(List, "lswTags").Items.Cast(Of ListViewItem).First(Function(x) x.Text = "T0").Selected = True
            Answer(Of UITagProperties)(Sub(f) Find(Of TextBox)(f, "txtDescription").Text = "Temperatura", "btnApply")
            Field(Of Button)(List, "btnModify").PerformClick()
            List.Close()
            Assert.Equal("Temperatura", ClientEngine.OpenSystem.Tags("T0").Description)
        End Sub

        <Fact>
        Public Sub ATagsAddressComesBackUnchangedThroughModify()
            ClientEngine.Security = New Access.Security
            ClientEngine.OpenSystem = New SystemStructure.System With {.Name = "Indirizzi"}
            Dim List As New UITagsList With {.Tags = ClientEngine.OpenSystem.Tags}
            List.Show()
            Answer(Of UITagProperties)(Sub(f)
                                           Find(Of TextBox)(f, "txtName").Text = "A"
                                           Find(Of TextBox)(f, "txtFromAddress").Text = "00040"
                                       End Sub, "btnApply")
            Field(Of MenuItem)(List, "mnuAddNumericTag").PerformClick()
            Dim Shown As New List(Of String)
            For i As Integer = 1 To 2
                Field(Of ListView)(List, "lswTags").Items.Cast(Of ListViewItem).First(Function(x) x.Text = "A").Selected = True
                Answer(Of UITagProperties)(Sub(f) Shown.Add(Find(Of TextBox)(f, "txtFromAddress").Text), "btnApply")
                Field(Of Button)(List, "btnModify").PerformClick()
            Next
            List.Close()
            Assert.Equal(New String() {"00040", "00040"}, Shown)
            Assert.Equal(&H40, ClientEngine.OpenSystem.Tags("A").Source.FromAddress)
        End Sub

        Private Shared Sub Mouse(ByVal c As Control, ByVal Name As String, ByVal x As Integer, ByVal y As Integer)
            GetType(Control).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        End Sub

        <Fact>
        Public Sub IconIsMovedResizedOnTheGridAndBoundToATagThroughItsProperties()
            ClientEngine.Security = New Access.Security
            ClientEngine.ClientConfiguration = New ClientConfiguration With {.DataServerPath = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))}
            ClientEngine.OpenSystem = New SystemStructure.System With {.Name = "Icone"}
            ClientEngine.OpenSystem.Tags.Add(New SystemStructure.NumericTag With {.Name = "Livello", .Description = "Livello vasca"})
            Dim Home As New SystemStructure.Page With {.Name = "Home"}
            Dim Icon As New SystemStructure.AnalogIcon With {.Name = "A1", .Font = New Font("Arial", 10), .Location = New Point(40, 30), .Size = New Size(60, 40), .SourceTags = New Specialized.StringCollection}
            Home.Icons.Add(Icon)
            ClientEngine.OpenSystem.Pages.Add(Home)
            Dim Page As UIDesignTimePage = ClientEngine.GetDesignTimeUIPage("Home")
            Page.Show()
            Page.Snap = True
            Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            Page.GetType().GetMethod("MouseLeftOnIcon", Flags).Invoke(Page, New Object() {Icon})
            Dim UI As Control = Icon.UI
            Mouse(UI, "OnMouseDown", 5, 5) : Mouse(UI, "OnMouseMove", 28, 22) : Mouse(UI, "OnMouseUp", 28, 22)
            Mouse(UI, "OnMouseDown", UI.Width - 1, UI.Height - 1) : Mouse(UI, "OnMouseMove", UI.Width + 12, UI.Height - 14) : Mouse(UI, "OnMouseUp", 0, 0)

            Dim Moved As Rectangle = UI.Bounds
            Answer(Of UIDesignTimeIconProperties)(Sub(f)
                                                       Answer(Of UITagsList)(Sub(l) Field(Of ListView)(l, "lswTags").Items(0).Selected = True, "btnApply")
                                                       Dim AddTag As Button = Field(Of Button)(f, "btnAddTag")
                                                       CType(AddTag.Parent.Parent, TabControl).SelectedTab = CType(AddTag.Parent, TabPage)
                                                       AddTag.PerformClick()
                                                   End Sub, "btnApply")
            Page.GetType().GetMethod("DoubleClickOnIcon", Flags, Nothing, New Type() {GetType(SystemStructure.Icon).MakeByRefType()}, Nothing).Invoke(Page, New Object() {Icon})
            Page.GetType().GetMethod("SelectIcon", Flags).Invoke(Page, New Object() {Nothing})
            Page.Close()
            Assert.Equal(Moved, New Rectangle(Icon.Location, Icon.Size))
            Assert.Equal(Rectangle.Empty, New Rectangle(Moved.X Mod 10, Moved.Y Mod 10, Moved.Width Mod 10, Moved.Height Mod 10))
            Assert.Equal("Livello", Icon.SourceTags(0))
            Assert.Equal("Livello vasca", Icon.Name)
        End Sub
    End Class
End Namespace
