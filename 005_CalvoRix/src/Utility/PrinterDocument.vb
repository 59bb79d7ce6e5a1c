' Prints plain text through a print dialog and preview, paginating it line by line and decorating
' pages with logos, a header rule and a footer showing the date, time and page number.
' DialogAndPrintText prepares a fresh PrintDocument, font and reader, then opens the preview
' through Print, which only works on the document prepared there. The PrintPage handler runs once
' per page and shares mStringReader and mPageCount across calls, resetting both after the last
' page so the document can be rendered again. The two subclasses only choose logo images and
' scales.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO

Namespace Utility

Public MustInherit Class PrinterDocument
    Private mDocument As PrintDocument
    Private mStringReader As StringReader
    Private mFont As Font
    Private mText As String
    ''' <summary>
    ''' Number of the page being drawn; a value of 1 selects the first-page layout, with logos and a
    ''' larger top margin.
    ''' </summary>
    Private mPageCount As Integer = 1

    Public CompanyLogo As Image
    Public ProductLogo As Image

    ''' <summary>
    ''' Layout offsets measured from PageBounds; subclasses may change them in their constructors.
    ''' </summary>
    Protected COMPANYLOGO_LEFTMARGIN As Integer = 20
    Protected COMPANYLOGO_TOPMARGIN As Integer = 45
    Protected COMPANYLOGO_SCALE As Single = 0.35

    Protected HEADERLINE_TOPMARGIN1stPage As Integer = 100
    Protected HEADERLINE_TOPMARGIN2ndPage As Integer = 50

    Protected SUBHEADER_LEFTMARGIN As Integer = 20
    Protected SUBHEADER_RIGTHMARGIN As Integer = 30
    Protected SUBHEADER_BOTTOMMARGIN As Integer = 75

    Protected PRINT_LEFTMARGIN As Integer = 20
    Protected BEGINPRINT1stPAGE_TOPMARGIN As Integer = 110
    Protected BEGINPRINT2ndPAGE_TOPMARGIN As Integer = 60

    Protected PRODUCTLOGO_TOPMARGIN As Integer = 45
    Protected PRODUCTLOGO_RIGHTMARGIN As Integer = 60
    Protected PRODUCTLOGO_SCALE As Single = 0.7

    Public Sub DialogAndPrintText(ByVal owner As System.Windows.Forms.IWin32Window, ByVal text As String)
        ' The old document and font are disposed and the handler is attached only to the new
        ' document, so repeated calls do not stack handlers.
        If mDocument IsNot Nothing Then mDocument.Dispose()
        If mFont IsNot Nothing Then mFont.Dispose()
        mDocument = New PrintDocument
        mText = text
        mStringReader = New StringReader(text)
        mFont = New Font("Arial", 9, FontStyle.Regular)

        mPageCount = 1

        AddHandler mDocument.PrintPage, AddressOf PrintDocumentLikeText

        Dim dlgPrint As New PrintDialog
        With dlgPrint
            .AllowPrintToFile = True
            .AllowSelection = False
            .AllowSomePages = False
            .PrinterSettings = New PrinterSettings
            With .PrinterSettings
                .PrintRange = PrintRange.AllPages
            End With
        End With

        ' Only OK copies the chosen printer settings and opens the preview; cancelling prints
        ' nothing.
        If dlgPrint.ShowDialog(owner) = DialogResult.OK Then
            mDocument.PrinterSettings = dlgPrint.PrinterSettings
            Print(owner)
        End If
        dlgPrint.Dispose()
    End Sub

    ''' <summary>
    ''' Shows a preview of mDocument; printing from the preview dialog runs the page handler again.
    ''' </summary>
    Public Sub Print(ByVal owner As System.Windows.Forms.IWin32Window)
        Dim ret As DialogResult
        Dim dlgPrint As New PrintPreviewDialog
        dlgPrint.Document = mDocument
        ret = dlgPrint.ShowDialog(owner)
        dlgPrint.Dispose()
    End Sub

    Private Sub PrintDocumentLikeText(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim line As String = ""
        Dim leftMargin As Single = e.PageBounds.Left + PRINT_LEFTMARGIN, topMargin As Single = e.PageBounds.Top
        Dim count, linesPerPage As Integer

        count = 0
        linesPerPage = 0

        If mPageCount = 1 Then

            topMargin += BEGINPRINT1stPAGE_TOPMARGIN

            PrintCompanyLogo(e)
            PrintProductLogo(e)

            ' Counts the lines that fit between the text start and the footer, less one spare
            ' line: with PageBounds.Top 0, height 1100 and a 15-unit font, (1100 - 75 - 110) / 15
            ' - 1 = 60; later pages give (1100 - 75 - 60) / 15 - 1 = 63.33, stored as 63.
            linesPerPage = (e.PageBounds.Height - SUBHEADER_BOTTOMMARGIN - topMargin) / mFont.GetHeight(g) - 1

        Else

            topMargin += BEGINPRINT2ndPAGE_TOPMARGIN
            linesPerPage = (e.PageBounds.Height - SUBHEADER_BOTTOMMARGIN - topMargin) / mFont.GetHeight(g) - 1

        End If

        PrintHeaderLine(e)

        Dim lineAlignment As StringFormat = New StringFormat()
        lineAlignment.Alignment = StringAlignment.Near
        lineAlignment.LineAlignment = StringAlignment.Near

        ' Tabs align to a first stop 80 units from the line start and a next stop 15 units after
        ' it.
        Dim tabStops(1) As Single
        tabStops(0) = 80
        tabStops(1) = 15
        lineAlignment.SetTabStops(0, tabStops)

        lineAlignment.Alignment = StringAlignment.Near
        lineAlignment.LineAlignment = StringAlignment.Near

        ' Ends at the page's line limit or when ReadLine returns Nothing at the end of the text.
        While count < linesPerPage
            line = mStringReader.ReadLine()
            If line Is Nothing Then Exit While

            Dim yPos As Integer = topMargin + (count * mFont.GetHeight(g))
            e.Graphics.DrawString(line, mFont, Brushes.Black, leftMargin, yPos, lineAlignment)
            count += 1
        End While

        ' If the text runs out exactly as the page fills, Peek reports the end, and clearing line
        ' stops here instead of requesting an empty page.
        If mStringReader.Peek() = -1 Then line = Nothing
        ' A loop that ended on a full page with text still unread leaves line set, so another page is requested.
        If Not line Is Nothing Then
            ' The footer is drawn before mPageCount is incremented, so it shows this page's
            ' number.
            PrintSubHeader(e)
            e.HasMorePages = True
            mPageCount += 1
        Else
            PrintSubHeader(e)
            e.HasMorePages = False
            ' Resetting the counter and reopening the reader over mText lets the same document be
            ' previewed or printed again from the start.
            mPageCount = 1
            mStringReader = Nothing
            mStringReader = New StringReader(mText)
        End If
    End Sub

    Private Sub PrintCompanyLogo(ByVal e As PrintPageEventArgs)
        If CompanyLogo Is Nothing Then Exit Sub
        Dim g As Graphics = e.Graphics
        g.DrawImage(CompanyLogo, e.PageBounds.Left + COMPANYLOGO_LEFTMARGIN, e.PageBounds.Top + COMPANYLOGO_TOPMARGIN, CInt(CompanyLogo.Width * COMPANYLOGO_SCALE), CInt(CompanyLogo.Height * COMPANYLOGO_SCALE))

    End Sub

    Private Sub PrintHeaderLine(ByVal e As PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        If mPageCount = 1 Then

            g.DrawLine(System.Drawing.Pens.Black, _
                        e.PageBounds.Left + COMPANYLOGO_LEFTMARGIN, _
                        e.PageBounds.Top + HEADERLINE_TOPMARGIN1stPage, _
                        e.PageBounds.Right - PRODUCTLOGO_RIGHTMARGIN, _
                        e.PageBounds.Top + HEADERLINE_TOPMARGIN1stPage)
        Else

            g.DrawLine(System.Drawing.Pens.Black, _
                        e.PageBounds.Left + COMPANYLOGO_LEFTMARGIN, _
                        e.PageBounds.Top + HEADERLINE_TOPMARGIN2ndPage, _
                        e.PageBounds.Right - PRODUCTLOGO_RIGHTMARGIN, _
                        e.PageBounds.Top + HEADERLINE_TOPMARGIN2ndPage)

        End If
    End Sub

    Private Sub PrintProductLogo(ByVal e As PrintPageEventArgs)
        If ProductLogo Is Nothing Then Exit Sub
        Dim g As Graphics = e.Graphics
        g.DrawImage(ProductLogo, e.PageBounds.Right - CInt(ProductLogo.Width * PRODUCTLOGO_SCALE) - PRODUCTLOGO_RIGHTMARGIN, e.PageBounds.Top + PRODUCTLOGO_TOPMARGIN, CInt(ProductLogo.Width * PRODUCTLOGO_SCALE), CInt(ProductLogo.Height * PRODUCTLOGO_SCALE))
    End Sub

    Private Sub PrintSubHeader(ByVal e As PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim rightMargin, leftMargin As Single
        leftMargin = e.PageBounds.Left + SUBHEADER_LEFTMARGIN
        ' The page number starts five font heights left of the right margin, leaving room for its
        ' digits.
        rightMargin = e.PageBounds.Right - SUBHEADER_RIGTHMARGIN - (mFont.GetHeight(g) * 5)

        Dim pageNumber As String = mPageCount.ToString()

        Dim centerAlignment As StringFormat = New StringFormat()
        centerAlignment.Alignment = StringAlignment.Near

        ' Footer text sits SUBHEADER_BOTTOMMARGIN above the page bottom, and the rule below is
        ' drawn 4 units higher.
        g.DrawString(Now.ToLongDateString & " " & Now.ToShortTimeString, mFont, Brushes.Black, leftMargin, e.PageBounds.Bottom - SUBHEADER_BOTTOMMARGIN, New StringFormat())

        g.DrawString(pageNumber, mFont, Brushes.Black, rightMargin, e.PageBounds.Bottom - SUBHEADER_BOTTOMMARGIN, centerAlignment)

        g.DrawLine(System.Drawing.Pens.Black, _
                        e.PageBounds.Left + COMPANYLOGO_LEFTMARGIN, _
                        e.PageBounds.Bottom - SUBHEADER_BOTTOMMARGIN - 4, _
                        e.PageBounds.Right - PRODUCTLOGO_RIGHTMARGIN, _
                        e.PageBounds.Bottom - SUBHEADER_BOTTOMMARGIN - 4)
    End Sub

End Class

''' <summary>
''' Loads both logos by name from a file-based resource set in the application folder; a logo that
''' comes back Nothing is skipped when drawing.
''' </summary>
Public Class PrinterPLCConfiguration
    Inherits PrinterDocument

    Public Sub New()
        COMPANYLOGO_SCALE = 0.35
        PRODUCTLOGO_SCALE = 0.3
        Dim resmngr As Resources.ResourceManager

        resmngr = Resources.ResourceManager.CreateFileBasedResourceManager("CalvoRix", Application.StartupPath, Nothing)

        ProductLogo = resmngr.GetObject("PrinteriPICLogo")
        CompanyLogo = resmngr.GetObject("PrinterCTILogo")

    End Sub

End Class

''' <summary>
''' Differs from the other subclass only in its product logo resource and its 0.55 scale.
''' </summary>
Public Class PrinterReports
    Inherits PrinterDocument

    Public Sub New()
        COMPANYLOGO_SCALE = 0.35
        PRODUCTLOGO_SCALE = 0.55
        Dim resmngr As Resources.ResourceManager

        resmngr = Resources.ResourceManager.CreateFileBasedResourceManager("CalvoRix", Application.StartupPath, Nothing)
        ProductLogo = resmngr.GetObject("PrinterCalvoRixLogo")
        CompanyLogo = resmngr.GetObject("PrinterCTILogo")
    End Sub


End Class

End Namespace
