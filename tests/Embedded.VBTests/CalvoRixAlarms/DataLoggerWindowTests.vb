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
    End Class
End Namespace
