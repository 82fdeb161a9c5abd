' Stand-in for the Crystal Reports types that the page uses (no registry serves Crystal Reports for Mono).
' It renders no PDF or workbook: ExportToHttpResponse writes the report as plain UTF-8 text.
' A template (.rpt) here is plain text: "table=NAME", then one "Column=Caption" line per column.

Namespace CrystalDecisions.Web
    Public Class CrystalReportViewer
        Inherits System.Web.UI.Control
    End Class
End Namespace

Namespace CrystalDecisions.Shared
    Public Enum ExportFormatType
        PortableDocFormat
        Excel
    End Enum
End Namespace

Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Implements IDisposable
        Private tableName As String
        Private ReadOnly columns As New List(Of String())
        Private ReadOnly parameters As New Dictionary(Of String, Object)
        Private source As DataSet

        Public Sub Load(ByVal path As String)
            For Each line As String In IO.File.ReadAllLines(path, Text.Encoding.UTF8)
                Dim pair() As String = line.Split(New Char() {"="c}, 2)
                If pair.Length < 2 Then Continue For
                If pair(0) = "table" Then tableName = pair(1) Else columns.Add(pair)
            Next
        End Sub

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            source = dataSet
        End Sub

        Public Sub SetParameterValue(ByVal name As String, ByVal value As Object)
            parameters(name) = value
        End Sub

        Public Sub ExportToHttpResponse(ByVal format As CrystalDecisions.Shared.ExportFormatType, ByVal response As System.Web.HttpResponse, ByVal asAttachment As Boolean, ByVal attachmentName As String)
            Dim output As New Text.StringBuilder()
            output.AppendLine("Report stand-in, plain text (not a PDF or a workbook); format asked for: " & format.ToString())
            output.AppendLine(If(parameters.ContainsKey("header"), CStr(parameters("header")), ""))
            output.AppendLine(String.Join(vbTab, columns.Select(Function(c) c(1))))
            If source IsNot Nothing AndAlso source.Tables.Contains(tableName) Then
                For Each row As DataRow In source.Tables(tableName).Rows
                    output.AppendLine(String.Join(vbTab, columns.Select(Function(c) CStr(row(c(0))))))
                Next
            End If
            response.Clear()
            response.ContentType = "text/plain"
            response.ContentEncoding = Text.Encoding.UTF8
            If asAttachment Then response.AddHeader("Content-Disposition", "attachment; filename=" & attachmentName)
            response.Write(output.ToString())
            response.Flush()
            response.SuppressContent = True ' Mono's End does not always stop the page from rendering after it
            response.End()
        End Sub

        ' Releases the loaded template and data source.
        Public Sub Dispose() Implements IDisposable.Dispose
            columns.Clear()
            parameters.Clear()
            source = Nothing
        End Sub
    End Class
End Namespace
