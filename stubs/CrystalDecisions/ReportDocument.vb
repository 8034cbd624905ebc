' Stand-in for the Crystal Reports runtime's ReportDocument: it does not read the report layout; it prints
' the report file's name and every row of the data source as "column: value" lines into a PDF (PDFsharp).
Imports System.Data
Imports System.IO
Imports System.Web
Imports CrystalDecisions.Shared
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Implements IDisposable
        Private reportName As String
        Private dataSource As DataSet

        Shared Sub New()
            GlobalFontSettings.FontResolver = New LomaFontResolver
        End Sub

        Public Sub Load(ByVal filename As String)
            If Not File.Exists(filename) Then Throw New FileNotFoundException("Report file not found", filename)
            reportName = Path.GetFileName(filename)
        End Sub

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            dataSource = dataSet
        End Sub

        ''' <summary>
        ''' formatType is ignored and the output is always PDF, whereas the Crystal Reports runtime
        ''' exports in the format requested.
        ''' </summary>
        Public Sub ExportToHttpResponse(ByVal formatType As ExportFormatType, ByVal response As HttpResponse, ByVal asAttachment As Boolean, ByVal attachmentName As String)
            Dim lines As New List(Of String) From {reportName}
            For Each table As DataTable In dataSource.Tables
                lines.Add(table.TableName)
                For Each row As DataRow In table.Rows
                    For Each column As DataColumn In table.Columns
                        lines.Add(column.ColumnName & ": " & row(column).ToString())
                    Next
                Next
            Next
            Dim pdf As New PdfDocument
            Dim font As New XFont("Loma", 10)
            Dim gfx As XGraphics = Nothing
            Dim y As Double = 0
            For Each line As String In lines
                If gfx Is Nothing OrElse y > 800 Then
                    gfx = XGraphics.FromPdfPage(pdf.AddPage())
                    y = 40
                End If
                gfx.DrawString(line, font, XBrushes.Black, 40, y)
                y += 14
            Next
            Dim stream As New MemoryStream
            pdf.Save(stream)
            response.Clear()
            response.ContentType = "application/pdf"
            response.AddHeader("Content-Disposition", If(asAttachment, "attachment", "inline") & "; filename=" & attachmentName & ".pdf")
            response.BinaryWrite(stream.ToArray())
            response.Flush()
            response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            reportName = Nothing
            dataSource = Nothing
        End Sub
    End Class

    Friend Class LomaFontResolver
        Implements IFontResolver

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo("Loma")
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes("/usr/share/fonts/truetype/tlwg/Loma.ttf")
        End Function
    End Class
End Namespace
