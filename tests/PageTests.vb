' Requests go to the page as ./test.sh serves it, on the data of tests/data.sql.
Public Class PageTests
    ''' <summary>
    ''' Query strings are appended straight after the question mark.
    ''' </summary>
    Private Const PageUrl As String = "http://127.0.0.1:8090/Inventory/Report/CRReportSummaryPrepareDocumentFormMaterials.aspx?"

    ' The report that the page sends, less the stand-in's first line (which names the format), and its content type.
    Private Shared Function Fetch(ByVal query As String, ByRef contentType As String) As String
        ' UTF-8 decoding keeps the Thai captions intact; WebClient throws WebException for an
        ' error status, which the failing-request check relies on.
        Using client As New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
            Dim body As String = client.DownloadString(PageUrl & query)
            contentType = client.ResponseHeaders("Content-Type")
            ' Line ends are reduced to LF so the expected strings can be written with vbLf alone.
            Return body.Replace(vbCrLf, vbLf)
        End Using
    End Function

    ''' <summary>
    ''' Checks the plain-text content type and the format line, then returns the body after that
    ''' first line.
    ''' </summary>
    Private Shared Function Report(ByVal query As String, ByVal format As String) As String
        Dim contentType As String = ""
        Dim body As String = Fetch(query, contentType)
        Assert.StartsWith("text/plain", contentType)
        ' The first line must name the expected export format exactly, followed by LF.
        Assert.StartsWith("Report stand-in, plain text (not a PDF or a workbook); format asked for: " & format & vbLf, body)
        Return body.Substring(body.IndexOf(vbLf) + 1)
    End Function

    <Fact>
    Public Sub WithoutChkOrExActionReturnsTheFormAndNoReport()
        Dim contentType As String = ""
        Dim body As String = Fetch("LangID=1", contentType)
        Assert.StartsWith("text/html", contentType)
        Assert.Contains("<form method=""post"" action=""CRReportSummaryPrepareDocumentFormMaterials.aspx?LangID=1"" id=""form1"">", body)
        Assert.DoesNotContain("Report stand-in", body)
    End Sub

    <Fact>
    Public Sub SummaryOfTwoDocumentsInEnglishPdf()
        Assert.Equal("Summary Batch Request Order" & vbLf &
                     "No." & vbTab & "Code" & vbTab & "Material" & vbTab & "Unit" & vbTab & "Amount" & vbLf &
                     vbTab & "Group" & vbTab & "Dry Goods" & vbTab & vbTab & vbLf &
                     vbTab & "Dept" & vbTab & "Flour" & vbTab & vbTab & vbLf &
                     "1" & vbTab & "T001" & vbTab & "Bread Flour" & vbTab & "Bag" & vbTab & "4,000.00" & vbLf &
                     "2" & vbTab & "T002" & vbTab & "Cake Flour" & vbTab & "Bag" & vbTab & "0.75" & vbLf &
                     vbTab & "Dept" & vbTab & "Sugar" & vbTab & vbTab & vbLf &
                     "1" & vbTab & "T003" & vbTab & "White Sugar" & vbTab & "Bag" & vbTab & "0.50" & vbLf &
                     vbTab & "Group" & vbTab & "Dairy" & vbTab & vbTab & vbLf &
                     vbTab & "Dept" & vbTab & "Milk" & vbTab & vbTab & vbLf &
                     "1" & vbTab & "T004" & vbTab & "Fresh Milk" & vbTab & "Bottle" & vbTab & "2.00" & vbLf,
                     Report("exAction=1&LangID=1&chk=901-1,902-1", "PortableDocFormat"))
        ' A document without its shop fails the request and does not come back as the plain form.
        Dim failure As Net.WebException = Assert.Throws(Of Net.WebException)(Function() Fetch("exAction=1&LangID=1&chk=901", ""))
        ' The server's 500 arrives as a WebException whose Response carries the status.
        Assert.Equal(Net.HttpStatusCode.InternalServerError, CType(failure.Response, Net.HttpWebResponse).StatusCode)
    End Sub

    <Fact>
    Public Sub SummaryInThaiExcelHeaderFollowsDocumentType()
        ' DocumentTypeID 1002 chooses the header text, and only the Dry Goods lines of document
        ' 902 appear.
        Dim bakery As String = Report("exAction=2&LangID=2&DocumentTypeID=1002&chk=902-1", "Excel")
        Assert.Equal("สรุปวัตถุดิบจาก เอกสารโอนเบเกอรี่" & vbLf &
                     "ลำดับ" & vbTab & "รหัส" & vbTab & "วัตถุดิบ" & vbTab & "หน่วย" & vbTab & "จำนวน" & vbLf &
                     vbTab & "Group" & vbTab & "Dry Goods" & vbTab & vbTab & vbLf &
                     vbTab & "Dept" & vbTab & "Flour" & vbTab & vbTab & vbLf &
                     "1" & vbTab & "T001" & vbTab & "Bread Flour" & vbTab & "Bag" & vbTab & "2,500.00" & vbLf &
                     "2" & vbTab & "T002" & vbTab & "Cake Flour" & vbTab & "Bag" & vbTab & "0.75" & vbLf, bakery)
        ' Without DocumentTypeID, the header names another document type.
        Assert.StartsWith("สรุปวัตถุดิบจาก เอกสารโอนย้ายสินค้า" & vbLf, Report("exAction=2&LangID=2&chk=902-1", "Excel"))
    End Sub

    <Fact>
    Public Sub StandardMaterialsOfABatchDocumentAreMerged()
        ' Recipe reports carry no group or dept rows, only numbered material lines.
        Dim header As String = "สรุปวัตถุดิบจากสูตรมาตรฐาน" & vbLf & "ลำดับ" & vbTab & "รหัส" & vbTab & "วัตถุดิบ" & vbTab & "หน่วย" & vbTab & "จำนวน" & vbLf
        Assert.Equal(header &
                     "1" & vbTab & "T001" & vbTab & "Bread Flour" & vbTab & "Bag" & vbTab & "13.00" & vbLf &
                     "2" & vbTab & "T003" & vbTab & "White Sugar" & vbTab & "Bag" & vbTab & "0.40" & vbLf &
                     "3" & vbTab & "T004" & vbTab & "Fresh Milk" & vbTab & "Bottle" & vbTab & "1.00" & vbLf,
                     Report("exAction=3&DocumentID=903&DocumentShopID=1", "PortableDocFormat"))
        ' An unknown document still yields the header, just with no material lines.
        Assert.Equal(header, Report("exAction=3&DocumentID=999&DocumentShopID=1", "PortableDocFormat"))
    End Sub

    <Fact>
    Public Sub EachColumnWindowFollowsThePreviousOneAndSpansFiveColumns()
        ' Instantiates the page class directly, with no request, to call its window methods.
        Dim page As New Inventory_Report_CRReportSummaryPrepareDocumentFormMaterials()
        For cycle As Integer = 1 To 40
            ' Together the two assertions fix each window at start 5 × (cycle − 1) and end start +
            ' 4: cycle 1 spans 0 to 4, cycle 2 spans 5 to 9, and cycle 40 spans 195 to 199.
            Assert.Equal(If(cycle = 1, 0, page.SetColIndexEnd(cycle - 1) + 1), page.SetColIndexStart(cycle))
            Assert.Equal(page.SetColIndexStart(cycle) + 4, page.SetColIndexEnd(cycle))
        Next
    End Sub
End Class
