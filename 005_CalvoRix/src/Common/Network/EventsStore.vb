Imports CalvoRix.Common.Resources
Imports System.IO
Imports System.Collections.Specialized

Namespace Common.Network
Public Class EventsStore
    Public FileName As String
    Dim MAXLENGTH As Integer = 5000000
    Dim mFileInfo As FileInfo
    Sub New(ByVal filename As String)
        Me.FileName = filename
    End Sub
    Public Sub Add(ByVal newevent As [Event])
        Dim fs As FileStream
        Dim br As BinaryWriter


        If newevent.Group = [Event].EventGroup.NONE Then
            Exit Sub
        End If

        CreateEventsBackup()

        fs = New FileStream(Me.FileName, FileMode.Append, FileAccess.Write)
        br = New BinaryWriter(fs)

        br.Write(CInt(newevent.Group))
        br.Write(newevent.Date.ToShortDateString & " " & newevent.Date.ToLongTimeString)
        br.Write(newevent.Description)
        br.Write(newevent.Node)
        br.Write(CInt(newevent.Type))
        br.Write(newevent.UserName)

        br.Flush()

        fs.Close()
    End Sub
    Public Function Read(ByVal filter As [Event].EventGroup) As Events
        Return Read(filter, FileName)
    End Function
    Public Function Read(ByVal filter As [Event].EventGroup, ByVal filename As String) As Events
        Dim LoadedEvents As New Events
        Dim fs As FileStream = Nothing
        Dim br As BinaryReader

        Try
            fs = New FileStream(filename, FileMode.Open)
            br = New BinaryReader(fs)
            fs.Seek(0, SeekOrigin.Begin)
            While br.BaseStream.Position < br.BaseStream.Length
                Dim group As [Event].EventGroup = br.ReadInt32
                Dim EventToLoad As New [Event](group)
                EventToLoad.Date = Date.Parse(br.ReadString)
                EventToLoad.Description = br.ReadString
                EventToLoad.Node = br.ReadString
                EventToLoad.Type = br.ReadInt32
                EventToLoad.UserName = br.ReadString
                If group = filter Or filter = [Event].EventGroup.ALLGROUPS Then
                    LoadedEvents.Add(EventToLoad)
                End If
            End While
            If Not fs Is Nothing Then
                fs.Close()
            End If
            Return LoadedEvents
        Catch ex As Exception

        Finally
            If Not fs Is Nothing Then
                fs.Close()
            End If
        End Try
        Return Nothing
    End Function
    Public Function GetBackupFilesName() As StringCollection
        Dim files As New StringCollection
        mFileInfo = New FileInfo(FileName)
        Dim folder As DirectoryInfo = mFileInfo.Directory
        Dim listfiles() As FileInfo = folder.GetFiles("*" & mFileInfo.Extension)
        For Each f As FileInfo In listfiles
            If f.FullName <> FileName Then
                files.Add(f.Name)
            End If
        Next
        Return files
    End Function
    Public Sub CreateEventsBackup()
        Dim ev As [Event]
        mFileInfo = New FileInfo(FileName)
        If mFileInfo.Exists Then
            If mFileInfo.Length > MAXLENGTH Then
                Dim AllEvents As Events = Read([Event].EventGroup.ALLGROUPS)
                If AllEvents Is Nothing Then AllEvents = New Events
                Dim MinDate As Date = Date.MinValue
                Dim MaxDate As Date = Date.MaxValue
                For Each ev In AllEvents
                    If ev.Date >= MinDate Then MinDate = ev.Date
                    If ev.Date <= MaxDate Then MaxDate = ev.Date
                Next
                Dim BackupName As String
                BackupName = StringResources.StringName(StringResources.StringNames.EventsBackUpHeader) & MaxDate.ToShortDateString & " " & MaxDate.ToShortTimeString & " " & StringResources.StringName(StringResources.StringNames.EventsBackUpSeparator) & " " & MinDate.ToShortDateString & " " & MinDate.ToShortTimeString
                BackupName = BackupName.Replace("/", "-")
                BackupName = BackupName.Replace(":", ".")
                mFileInfo.CopyTo(mFileInfo.DirectoryName + "\" + BackupName & mFileInfo.Extension, True)
                mFileInfo.Delete()
            End If
        End If
    End Sub
End Class
End Namespace
