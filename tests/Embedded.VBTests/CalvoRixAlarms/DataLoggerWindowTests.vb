Imports CalvoRix.Client
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Client.UserInterfaces
Imports HMIFixture = Embedded.VBTests.CalvoRixHMI.HMIFixture

Namespace CalvoRixAlarms
    ''' <summary>The HMI's data-logger icon window on the HMI fixture's system, whose OPC tags have no source.</summary>
    Public Class DataLoggerWindowTests
        Implements IClassFixture(Of HMIFixture)

        Private F As HMIFixture

        Public Sub New(ByVal Fixture As HMIFixture)
            F = Fixture
        End Sub

        <Fact>
        Public Sub TheDataLoggerWindowListsTheTagsItsTrackCanPointAt()
            Dim Opened As Boolean = ClientEngine.OpenSystem Is Nothing ' another class's fixture may have left its system open
            If Opened Then
                F.Host.OpenSystem("Prova")
                Assert.True(HMIFixture.WaitFor(Function() F.Host.MdiChildren.Length > 0))
            End If
            Dim L1 As New DataLoggerTag With {.Name = "L1", .Tracks = 1, .IsPointer1 = True, .Type1 = "SHORT", .PasswordRequired = False, _
                .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 48, .ToAddress = 63}}
            ClientEngine.OpenSystem.Tags.Add(L1)
            Dim Icon As New DataLoggerIcon With {.Name = "L1", .SourceTags = New Specialized.StringCollection From {"L1"}, .Font = New Font("Arial", 8)}
            Icon.Tags = ClientEngine.OpenSystem.Tags
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(Icon)
            Win.Show()
            Dim Track As ComboBox = Win.Controls.Find("cmbTrack1", True)(0)
            Assert.Contains(CType(Track.DataSource, IEnumerable).Cast(Of Object), Function(s) s.Tag IsNot Nothing AndAlso s.Tag.Name = "T1")
            Win.Close()
            ClientEngine.OpenSystem.Tags.Remove("L1")
            If Opened Then ClientEngine.OpenSystem = Nothing
        End Sub

        ''' <summary>A BOOL track's pointer word &amp;H80000014 names bit 7 (mask &amp;H80) at address 20: the track shows the digital tag B7.</summary>
        <Fact>
        Public Sub ABoolTrackShowsTheDigitalTagOfBit7OfItsPointer()
            Dim Opened As Boolean = ClientEngine.OpenSystem Is Nothing
            If Opened Then
                F.Host.OpenSystem("Prova")
                Assert.True(HMIFixture.WaitFor(Function() F.Host.MdiChildren.Length > 0))
            End If
            Dim B7 As New DigitalTag With {.Name = "B7", .NumberOfBit = 7, .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 20, .ToAddress = 20}}
            Dim L2 As New DataLoggerTag With {.Name = "L2", .Tracks = 1, .IsPointer1 = True, .Type1 = "BOOL", .Buffer1Address = 1000, .PasswordRequired = False, _
                .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 1000, .ToAddress = 1003}}
            ClientEngine.OpenSystem.Tags.Add(B7)
            ClientEngine.OpenSystem.Tags.Add(L2)
            Dim Written As Boolean = False
            ClientEngine.SendWriteBufferMission(L2, New Byte() {&H14, 0, 0, &H80}, Sub(m) Written = True, Nothing)
            Assert.True(HMIFixture.WaitFor(Function() Written))
            Dim Icon As New DataLoggerIcon With {.Name = "L2", .SourceTags = New Specialized.StringCollection From {"L2"}, .Font = New Font("Arial", 8)}
            Icon.Tags = ClientEngine.OpenSystem.Tags
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(Icon)
            Win.Show()
            Dim Track As ComboBox = Win.Controls.Find("cmbTrack1", True)(0)
            Dim Modify As Control = Win.Controls.Find("btnModify", True)(0)
            Assert.True(HMIFixture.WaitFor(Function() Modify.Enabled))
            Dim Selected As Object = Track.SelectedItem.Tag
            Win.Close()
            ClientEngine.OpenSystem.Tags.Remove("L2")
            ClientEngine.OpenSystem.Tags.Remove("B7")
            If Opened Then ClientEngine.OpenSystem = Nothing
            Assert.Same(B7, Selected)
        End Sub
    End Class
End Namespace
