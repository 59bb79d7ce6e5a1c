' Builds reports from HTML templates found in the configuration folder. LoadReport reads one file,
' takes settings such as the title, update interval, delivery date and time, recipients and output
' file name from custom sysc* elements, and records each sysctag placeholder with its position.
' FillReport then produces FilledHtml by cutting out the syscnethead block and substituting each
' placeholder's Value, optionally writing the result to the report folder under the data server
' path. LoadReports runs load then fill for each template and stores the results on the alarm
' system.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text
Imports CalvoRix.Client.AlarmServer

Imports CalvoRix.Common.Resources


Namespace Client.Reports

Public Class HTMLReport

    ''' <summary>
    ''' Template text as read from disk; HTMLTag offsets are positions in this string, so it must
    ''' stay unchanged after LoadReport.
    ''' </summary>
    Public OriginalHtml As String
    Public FilledHtml As String
    Public Updating As Boolean
    Public Name As String = ""
    Public Recipients As String = ""
    Public DeliverDate As String = ""
    Public DeliverTime As String = ""
    Public WebFile As String = ""
    ''' <summary>
    ''' Read from syscupdatetime, and 60 when that element is absent or not an integer.
    ''' </summary>
    Public UpdateTime As Integer = 60
    Public LastUpdate As DateTime = #12:00:00 AM#
    Public LastDeliver As DateTime = #12:00:00 AM#
    Public Delivered As Boolean = False
    ''' <summary>
    ''' A field named System hides the System namespace inside this class, which is why LoadReport
    ''' reaches StreamReader through Global.System.IO.
    ''' </summary>
    Public System As SystemStructure.System

    Public HTMLTags As New List(Of HTMLTag)

    ''' <summary>
    ''' Replaces alsys.HTMLReports with a new list on each call, so reports loaded earlier are
    ''' dropped rather than merged.
    ''' </summary>
    Public Shared Sub LoadReports(ByVal sys As SystemStructure.System, ByVal alsys As SystemAllarm)


        alsys.HTMLReports = New List(Of HTMLReport)

        'load dei report della configurazione utente

        Dim dir As New DirectoryInfo(sys.ConfigurationURL)
        Dim fi As FileInfo
        Dim htmlreport As HTMLReport
        For Each fi In dir.GetFiles()
            ' The extension test is an exact, case-sensitive string compare, so .html or .HTM
            ' files are skipped.
            If fi.Extension = ".htm" Then
                htmlreport = LoadReport(fi.FullName, sys)
                ' LoadReport returns Nothing on a read or parse failure; such files are left out
                ' so one bad template does not stop the rest.
                If Not htmlreport Is Nothing Then
                    ' Filled at once so each stored report has FilledHtml; since LoadReport never
                    ' sets Value, every placeholder still shows its default here.
                    htmlreport.FillReport()
                    alsys.HTMLReports.Add(htmlreport)
                End If
            End If
        Next

    End Sub
    Public Shared Function LoadReport(ByVal filename As String, ByVal sys As SystemStructure.System) As HTMLReport

        Dim sr As StreamReader
        Dim report As New HTMLReport
        Try

            sr = New Global.System.IO.StreamReader(filename)

            report.OriginalHtml = sr.ReadToEnd()

            Dim title As Match
            Try
                ' Without RegexOptions.Singleline the dot does not cross line breaks, so each
                ' settings element must open and close on one line, and names are matched
                ' case-sensitively.
                title = Regex.Match(report.OriginalHtml, "<title\b[^>]*>(?<title>.*?)</title>")
                report.Name = title.Groups("title").ToString()
            Catch ex As Exception
                report.UpdateTime = 60
            End Try
            Try
                Dim updatetime As Match = Regex.Match(report.OriginalHtml, "<syscupdatetime\b[^>]*>(?<updatetime>.*?)</syscupdatetime>")
                ' If the element is missing or its text is not an integer, Integer.Parse throws
                ' and the catch sets 60; for example, <syscupdatetime>30</syscupdatetime> gives
                ' 30.
                report.UpdateTime = Integer.Parse(updatetime.Groups("updatetime").ToString())
            Catch ex As Exception
                report.UpdateTime = 60
            End Try

            Try
                Dim deliverdate As Match = Regex.Match(report.OriginalHtml, "<syscdeliverdate\b[^>]*>(?<deliverdate>.*?)</syscdeliverdate>")
                report.DeliverDate = deliverdate.Groups("deliverdate").ToString()
            Catch ex As Exception
                report.DeliverDate = "EveryDay"
            End Try

            Try
                Dim delivertime As Match = Regex.Match(report.OriginalHtml, "<syscdelivertime\b[^>]*>(?<delivertime>.*?)</syscdelivertime>")
                report.DeliverTime = delivertime.Groups("delivertime").ToString()
            Catch ex As Exception
                report.DeliverTime = "9:00"
            End Try
            Try
                Dim webf As Match = Regex.Match(report.OriginalHtml, "<syscwebfile\b[^>]*>(?<webfile>.*?)</syscwebfile>")
                report.WebFile = webf.Groups("webfile").ToString()
            Catch ex As Exception
                report.WebFile = ""
            End Try
            Try
                Dim recips As Match = Regex.Match(report.OriginalHtml, "<syscdeliverrecipients\b[^>]*>(?<recipients>.*?)</syscdeliverrecipients>")
                report.Recipients = recips.Groups("recipients").ToString()
            Catch ex As Exception
                report.Recipients = ""
            End Try

            report.System = sys
            ' Each sysctag block becomes one HTMLTag, and Matches yields them in document order,
            ' which FillReport needs when it shifts offsets.
            Dim collection As MatchCollection = Regex.Matches(report.OriginalHtml, "<sysctag\b[^>]*>(.*?)</sysctag>")

            For Each m As Match In collection
                Dim htmltag As New HTMLTag
                ' Source, formula and format are searched only inside this match's text, so they
                ' must sit within the same sysctag.
                Dim tagMatch As Match = Regex.Match(m.ToString(), "<source\b[^>]*>(?<tag>.*?)</source>")
                Dim formulaMatch As Match = Regex.Match(m.ToString(), "<formula\b[^>]*>(?<formula>.*?)</formula>")
                Dim formulagrp As Group = formulaMatch.Groups("formula")
                If Not formulagrp Is Nothing Then
                    htmltag.Formula = formulagrp.ToString()
                Else
                    htmltag.Formula = ""
                End If
                Dim formatMatch As Match = Regex.Match(m.ToString(), "<format\b[^>]*>(?<format>.*?)</format>")
                Dim formatgrp As Group = formatMatch.Groups("format")
                If Not formatgrp Is Nothing Then
                    htmltag.Format = formatgrp.ToString()
                Else
                    htmltag.Format = ""
                End If
                htmltag.Tag = tagMatch.Groups("tag").ToString()
                ' Keeping the exact text with its index and length in OriginalHtml lets FillReport
                ' replace just this occurrence.
                htmltag.HTMLString = m.ToString()
                htmltag.StartIndex = m.Index
                htmltag.Length = m.Length

                report.HTMLTags.Add(htmltag)
            Next

            Return report

        Catch ex As Exception
            Return Nothing
        Finally
            If sr Is Nothing = False Then sr.Close()
        End Try


    End Function

    ''' <summary>
    ''' Starts again from OriginalHtml each time, so it can be called repeatedly as values change.
    ''' </summary>
    Public Sub FillReport()

        FilledHtml = OriginalHtml
        Dim idx As Integer = 0
        Dim sb As New StringBuilder(FilledHtml)

        ' When neither marker exists, both failed matches report index 0 and length 0, so Remove
        ' deletes nothing and idx stays 0.
        Dim nethead As Match = Regex.Match(FilledHtml, "<syscnethead\b[^>]*>")
        Dim nethead2 As Match = Regex.Match(FilledHtml, "</syscnethead>")
        sb.Remove(nethead.Index, nethead2.Index + nethead2.Length - nethead.Index)
        ' idx is the shift between builder positions and OriginalHtml positions, which assumes the
        ' removed block precedes every sysctag; for example, a block from 10 to 64 removes 54
        ' characters, giving idx -54.
        idx = idx - (nethead2.Index + nethead2.Length - nethead.Index)
        

        For Each tag As HTMLTag In HTMLTags
            ' Replaces only within this placeholder's shifted span: continuing the example, a
            ' 30-character tag at 200 is sought at 146, and the value "12.5" moves idx by 4 - 30
            ' to -80.
            sb.Replace(tag.HTMLString, tag.Value, tag.StartIndex + idx, tag.Length)
            idx = idx + (tag.Value.Length - tag.HTMLString.Length)
        Next

        FilledHtml = sb.ToString()

        If WebFile <> "" Then

            'Salvataggio del file nella cartella documenti
            Dim sw As StreamWriter = Nothing

            Dim repo As New HTMLReport

            Try
                ' Written UTF-32 to the report folder, overwriting any earlier file; write errors
                ' are ignored.
                Dim complete_path = AllarmEngine.AllarmConfiguration.DataServerPath + FileResources.PathName(FileResources.PathNames.ReportPath) + "\" + WebFile
                sw = New StreamWriter(complete_path, False, Encoding.UTF32)
                sw.Write(FilledHtml)
                sw.Close()
            Catch ex As Exception
            Finally
                If sw Is Nothing = False Then sw.Close()
            End Try


        End If

    End Sub

End Class

''' <summary>
''' One sysctag placeholder: source tag name, optional formula and format text, the exact text to
''' replace and where it sits in OriginalHtml.
''' </summary>
Public Class HTMLTag

    Public Tag As String = ""
    Public HTMLString As String = ""
    ''' <summary>
    ''' Inserted as-is by FillReport until something assigns a real value.
    ''' </summary>
    Public Value As String = "-"
    Public Formula As String = ""
    Public Format As String = ""
    Public StartIndex As Integer = 0
    Public Length As Integer = 0
    Public Updated As Boolean = False

End Class

End Namespace
