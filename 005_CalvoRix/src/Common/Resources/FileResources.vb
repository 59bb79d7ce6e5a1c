' Maps enum identifiers to the folder fragments, file extensions and file names shared by the
' packages, so callers build paths from one place. The results come in three forms: absolute paths
' rooted at Application.StartupPath, fragments that start with a backslash and are meant to be
' appended to a base folder, and bare names with no separator. Callers must know which form an
' entry has before concatenating it.
Namespace Common.Resources

Public Class FileResources
    ''' <summary>
    ''' Indici del percorso classico di un File.
    ''' </summary>
    Public Enum PathNames
        DataServerDefaultPath
        SystemsPath
        PagesPath
        IconsPath
        TemplatesPath
        IOServerDefaultPath
        MediaPath
        ReportPath
    End Enum


    Public Enum ExtensionName
        ZipFile
    End Enum

    ''' <summary>
    ''' I nomi dei file da poter reperire dalla Function FileResources.FileName
    ''' </summary>
    Public Enum FileNames
        AllarmWAV
        WarningWAV
        SystemStatusFile
        ClientConfigurationFile
        AllarmConfigurationFile
        ServerConfigurationFile
        ServerConfigurationFileWithoutPath
        AlarmConfigurationFileWithoutPath
        SecurityFile
        SystemConfigurationFile
        DefaultTemplateFile
        Server
        AllarmServer
        EventsFile
    End Enum

    ''' <summary>
    ''' Restituisce il path di default associati conmune tra i diversi pacchetti.
    ''' </summary>
    Public Shared Function PathName(ByVal index As PathNames) As String
        ' Only DataServerDefaultPath and IOServerDefaultPath are absolute. For example, with
        ' startup folder C:\App\bin, DataServerDefaultPath gives "C:\App\bin\..\Data Server",
        ' which the file system resolves to C:\App\Data Server, and appending SystemsPath then
        ' gives "...\Data Server\Systems".
        Select Case index
            Case PathNames.DataServerDefaultPath
                Return Application.StartupPath & "\..\Data Server"
            Case PathNames.IOServerDefaultPath
                Return Application.StartupPath & "\.."
            Case PathNames.SystemsPath
                Return "\Systems"
            Case PathNames.PagesPath
                Return "\Pages"
            Case PathNames.IconsPath
                Return "\Icons"
            Case PathNames.MediaPath
                Return "\Media"
            Case PathNames.ReportPath
                Return "\Reports"
            Case PathNames.TemplatesPath
                Return "\Templates"
            ' Every PathNames member has a Case, so the empty string comes back only for an
            ' integer cast to PathNames outside the enum's range.
            Case Else
                Return ""
        End Select
    End Function

    Public Shared Function Extensions(ByVal index As ExtensionName) As String
        Select Case index
            Case ExtensionName.ZipFile
                Return ".ZIP"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Restituisce i nomi dei file attraverso la funzione FileName.
    ''' </summary>
    ''' <param name="index">Indice del file di cui si vuole sapere il nome.</param>
	Public Shared Function FileName(ByVal index As FileNames) As String
		' The three Configuration entries are full paths under the startup folder, the
		' WithoutPath, security, sound and template entries start with a backslash, and the
		' remaining entries are bare names that need a separator added by the caller.
		Select Case index
			Case FileNames.SystemStatusFile
				Return "Status.scx"
			Case FileNames.ClientConfigurationFile
            Return Application.StartupPath & "\Client Configuration.acx"
			Case FileNames.AllarmConfigurationFile
            Return Application.StartupPath & "\Alarm Configuration.acx"
			Case FileNames.ServerConfigurationFile
            Return Application.StartupPath & "\Server Configuration.acx"
			Case FileNames.ServerConfigurationFileWithoutPath
				Return "\Server Configuration.acx"
			Case FileNames.AlarmConfigurationFileWithoutPath
				Return "\Alarm Configuration.acx"
			Case FileNames.SecurityFile
				Return "\bin.calvorix"
			Case FileNames.AllarmWAV
				Return "\Alarm.wav"
			Case FileNames.WarningWAV
				Return "\Warning.wav"
            Case FileNames.SystemConfigurationFile
                Return "System.scx"
            Case FileNames.DefaultTemplateFile
                Return "\default.def"
            ' Server carries the ".EXE" extension, but AllarmServer is returned without one.
            Case FileNames.Server
                Return "CalvoRix.Server.EXE"
            Case FileNames.AllarmServer
                Return "CalvoRix.Alarms"
            Case FileNames.EventsFile
                Return "Events.evn"
            Case Else
				Return ""
		End Select
	End Function


End Class


End Namespace
