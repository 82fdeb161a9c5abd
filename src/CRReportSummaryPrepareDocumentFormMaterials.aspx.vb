Imports POSMySQL.POSControl
Imports POSInventoryPOROModule
Imports MySql.Data.MySqlClient
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Web
Imports System.Web.Security
Imports System.Web.Profile
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports ClsWebInventory
Imports pRoMiSeLanguage

''' <summary>
''' Builds a material-summary report from query-string parameters and sends it to the browser as a
''' PDF or Excel file through Crystal Reports. Page_Init picks the English or Thai .rpt layout, and
''' Page_Load opens the database connection, reads the parameters and creates objInv, which both
''' dataset builders call. When exAction is 3, one batch document's standard materials go through
''' SearchDocumentSummaryPrefinish and GenarateDatasetForPrintBySummaryPrefinish and are exported as
''' PDF. Otherwise the "chk" list of document/shop pairs goes through GenarateDataset and is
''' exported as PDF (exAction 1) or Excel (exAction 2). The connection opened in Page_Load is closed
''' in Page_Unload, so every data call must happen between those two events.
''' </summary>
Public Class Inventory_Report_CRReportSummaryPrepareDocumentFormMaterials
    Inherits System.Web.UI.Page

#Region " Declaration "

    Dim objDB As New POSMySQL.POSControl.CDBUtil()
    Dim objCnn As New MySqlConnection()
    Dim docData As POSInventoryPOROModule.RequestAndPrepareBatch_Data
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule

    Dim InvC As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    ''' <summary>
    ''' Starts at 1, but Page_Load always replaces it with the InvenID query value before objInv is
    ''' created.
    ''' </summary>
    Dim InvId As Integer = 1
    ''' <summary>
    ''' Replaced in Page_Load only when LangID is present and numeric. Page_Init reads LangID on its
    ''' own, so the layout choice does not depend on this field.
    ''' </summary>
    Dim langID As Integer = 2 ' 1 = Eng , 2 = Th  (Default=2)
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    Dim ListLangData As New List(Of Language_Data)
    Dim pms_url As String = ""
    ''' <summary>
    ''' Default used when the DocumentTypeID query value is missing or not numeric. The header
    ''' choice in Page_Load reads the raw query value instead of this field.
    ''' </summary>
    Dim DocumentTypeID As Integer = 3
    Dim RequestDocumentTypeID As Integer = 17
    ''' <summary>
    ''' Set in Page_Load: 0 when InvenID is 1, otherwise 1. It is only appended to pms_url.
    ''' </summary>
    Dim headHQOrBranch As Integer = 0
    Dim staffData As ClsWebInventory.Staff_Data
    Dim shopData As ClsWebInventory.Shop_Data
#End Region

    Dim strResultText As String = ""
    Dim crPath As String
    Dim docHeader As String

    Dim PrinterName As String = ""
    ''' <summary>
    ''' Never shown. Each export path hides it and streams the exported file straight into the
    ''' response.
    ''' </summary>
    Protected WithEvents CrReport As CrystalDecisions.Web.CrystalReportViewer
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' The query string is compared with an Integer, so VB converts the string to a number. A
        ' missing LangID converts to 0 and falls through to the Thai layout.
        If Request.QueryString("LangID") = 1 Then 'Eng
            crPath = Server.MapPath("..\Report\CRBatchSummaryTransferFormMaterials-EN.rpt")
        ElseIf Request.QueryString("LangID") = 2 Then 'Th 
            crPath = Server.MapPath("..\Report\CRBatchSummaryTransferFormMaterials-TH.rpt")
        Else
            ' Every value other than 1 and 2 also uses the Thai layout, matching the default
            ' langID of 2.
            crPath = Server.MapPath("..\Report\CRBatchSummaryTransferFormMaterials-TH.rpt")
        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ''==== Prepare Require Data ====
            objCnn = objDB.EstablishConnection()
            ' Each optional parameter overrides its field default only when it is present and
            ' numeric. Anything else keeps the value set in the declarations.
            If Not Request.QueryString("LangID") Is Nothing And IsNumeric(Request.QueryString("LangID")) Then
                langID = CInt(Request.QueryString("LangID"))
            End If
            If Not Request.QueryString("StaffID") Is Nothing And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = CInt(Request.QueryString("StaffID"))
            End If
            If Not Request.QueryString("StaffRoleID") Is Nothing And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            End If
            If Not Request.QueryString("DocumentTypeID") Is Nothing And IsNumeric(Request.QueryString("DocumentTypeID")) Then
                DocumentTypeID = CInt(Request.QueryString("DocumentTypeID"))
            End If
            If Not Request.QueryString("RequestDocumentTypeID") Is Nothing And IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then
                RequestDocumentTypeID = CInt(Request.QueryString("RequestDocumentTypeID"))
            End If
            ' Built from the values after the defaults have been applied. InvenID is appended as
            ' the raw query text because it has not been parsed yet.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")

            Dim strMsg As String = ""
            Dim ListInvData As New List(Of Shop_Data)
            ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, ListInvData, strMsg)

            ' InvenID is required here: CInt fails on a missing or non-numeric value, and the
            ' Catch below rethrows that error.
            InvId = CInt(Request.QueryString("InvenID"))
            ' Any InvenID other than 1 gives headHQOrBranch = 1. For example, InvenID=1 gives 0
            ' and InvenID=7 gives 1.
            If (Request.QueryString("InvenID") = 1) Then
                headHQOrBranch = 0
            Else
                headHQOrBranch = 1
            End If
            pms_url = pms_url & "&headHQOrBranch=" & headHQOrBranch

            Me.docData = New POSInventoryPOROModule.RequestAndPrepareBatch_Data
            ' objInv keeps the connection, staff, inventory and language values given here.
            ' GenarateDataset and SearchDocumentSummaryPrefinish both use it, so it must be
            ' created before either one runs.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

            ''*****************************************
            Dim instr As String = ""
            ' Expected as comma-separated "documentID-shopID" pairs, for example "12-3,15-3".
            instr = Request.QueryString("chk")

            Dim docMenuID As String = ""
            ' Request.Params also searches form fields, cookies and server variables, so exAction
            ' can come from a query string or from a post.
            If Request.Params("exAction") = 3 Then  'Export PDF
                ''==== Prepare Display Data ====

                ''==== Select Query to Prepare Report Data ====
                Dim ds_doc As DataSet
                ' Reads DocumentID and DocumentShopID from the query string, not from "chk".
                ds_doc = SearchDocumentSummaryPrefinish()

                Using rpt As New CrystalDecisions.CrystalReports.Engine.ReportDocument
                    ' Hides the viewer so the page does not render it alongside the exported file.
                    CrReport.Visible = False
                    ' crPath was set in Page_Init, which runs before Load.
                    rpt.Load(crPath)
                    rpt.SetDataSource(ds_doc)

                    ' Only langID 2 gets the Thai header. Every other value gets the English text.
                    If langID = 2 Then 'Thai
                        rpt.SetParameterValue("header", "สรุปวัตถุดิบจากสูตรมาตรฐาน")
                    Else
                        rpt.SetParameterValue("header", "Summary Batch Request Order")
                    End If

                    ' Writes the PDF inline rather than as an attachment, with "Document" as the
                    ' file name. No other output follows it on this path.
                    rpt.ExportToHttpResponse(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, Response, False, "Document")
                End Using

            Else
                ' A missing "chk" compares equal to "" in VB, so with no selection nothing is
                ' built or exported.
                If instr <> "" Then
                    docMenuID = instr
                    Dim splitText() As String
                    Dim arrSplitAll() As String
                    ' Both branches produce the same result, because Split on a string without a
                    ' comma returns a single element. For example, "12-3,15-3" becomes
                    ' {"12-3","15-3"} and "12-3" becomes {"12-3"}.
                    If docMenuID.IndexOf(",") >= 0 Then
                        splitText = docMenuID.Split(",")

                        arrSplitAll = New String() {} 'init array to prevent error
                        For i As Integer = 0 To splitText.Length - 1
                            ' ReDim Preserve with the current length as the new upper bound adds
                            ' one slot. The new last index is then filled in.
                            ReDim Preserve arrSplitAll(arrSplitAll.Length) 'redim ขนาด array เพิ่มขึ้น
                            arrSplitAll(arrSplitAll.Length - 1) = splitText(i)
                        Next
                    Else
                        arrSplitAll = New String() {} 'init array to prevent error
                        ReDim Preserve arrSplitAll(arrSplitAll.Length) 'redim ขนาด array เพิ่มขึ้น
                        arrSplitAll(arrSplitAll.Length - 1) = docMenuID
                    End If

                    ''============ Display Code====================================

                    Dim data As String = ""
                    Dim ArrayDocID() As Integer = New Integer() {}
                    Dim ArrayDocShopID() As Integer = New Integer() {}

                    Dim arrData() As String

                    ' Each entry is split on "-". Part 0 is the document ID and part 1 is the shop
                    ' ID, kept at the same index in two parallel arrays; for example, "12-3" adds
                    ' 12 and 3. An entry without "-" or with non-numeric parts makes the indexing
                    ' or the CInt fail.
                    For i As Integer = 0 To arrSplitAll.Count - 1
                        data = arrSplitAll(i)
                        arrData = data.Split("-")
                        ReDim Preserve ArrayDocID(ArrayDocID.Length)
                        ArrayDocID(ArrayDocID.Length - 1) = CInt(arrData(0))
                        ReDim Preserve ArrayDocShopID(ArrayDocShopID.Length)
                        ArrayDocShopID(ArrayDocShopID.Length - 1) = CInt(arrData(1))
                    Next

                    ''===========================================================

                    Dim ds_doc As DataSet
                    ' Both arrays are passed in the order of the "chk" list, so pair k is
                    ' (ArrayDocID(k), ArrayDocShopID(k)).
                    ds_doc = GenarateDataset(ArrayDocID, ArrayDocShopID)

                    Using rpt As New CrystalDecisions.CrystalReports.Engine.ReportDocument
                        CrReport.Visible = False
                        rpt.Load(crPath)
                        rpt.SetDataSource(ds_doc)

                        ' Reads the raw query value, so the type-1002 header appears only when
                        ' DocumentTypeID is literally 1002 in the URL. Only the Thai header
                        ' differs between the two branches; the English text is the same.
                        If Request.QueryString("DocumentTypeID") = 1002 Then
                            If langID = 2 Then 'Thai
                                rpt.SetParameterValue("header", "สรุปวัตถุดิบจาก เอกสารโอนเบเกอรี่")
                            Else
                                rpt.SetParameterValue("header", "Summary Batch Request Order")
                            End If


                        Else
                            If langID = 2 Then 'Thai
                                rpt.SetParameterValue("header", "สรุปวัตถุดิบจาก เอกสารโอนย้ายสินค้า")
                            Else
                                rpt.SetParameterValue("header", "Summary Batch Request Order")
                            End If
                        End If
                        ' exAction 1 exports PDF and 2 exports Excel. Any other value loads the
                        ' report and fills its data but exports nothing.
                        If Request.Params("exAction") = 1 Then  'Export PDF
                            rpt.ExportToHttpResponse(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, Response, False, "Document")

                        ElseIf Request.Params("exAction") = 2 Then  'Export Excel
                            rpt.ExportToHttpResponse(CrystalDecisions.Shared.ExportFormatType.Excel, Response, False, "Document")

                        End If
                    End Using

                End If

            End If

        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace, so the Catch adds
            ' nothing beyond passing the error on.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Builds the dataset that the loaded report binds to by table and column name through
    ''' SetDataSource. The header and column tables get no rows. dtBatchDataTransfer gets Group,
    ''' Dept and material rows in the order the summary call returns them. Every cell is a string:
    ''' unused cells are "" and the amount is preformatted text.
    ''' </summary>
    Public Function GenarateDataset(ByVal requestBatchID() As Integer, ByVal requestBatchShopID() As Integer) As DataSet
        Dim ds As New DataSet
        Dim dt_header As New DataTable
        Dim dt_batch As New DataTable
        Dim dt_batch_col As New DataTable
        dt_header.Clear()
        dt_header.TableName = "dtDocHeader"
        dt_header.Columns.Add("DocumentTypeName", GetType(String))
        dt_header.Columns.Add("DocumentNumber", GetType(String))
        dt_header.Columns.Add("DocumentRefNumber", GetType(String))
        dt_header.Columns.Add("InvoiceRef", GetType(String))
        dt_header.Columns.Add("DocumentDate", GetType(DateTime))
        dt_header.Columns.Add("DocumentNote", GetType(String))
        dt_header.Columns.Add("VendorCode", GetType(String))
        dt_header.Columns.Add("VendorName", GetType(String))
        dt_header.Columns.Add("VendorAddress1", GetType(String))
        dt_header.Columns.Add("VendorAddress2", GetType(String))
        dt_header.Columns.Add("VendorCity", GetType(String))
        dt_header.Columns.Add("ProvinceName", GetType(String))
        dt_header.Columns.Add("VendorZipCode", GetType(String))
        dt_header.Columns.Add("VendorTelephone", GetType(String))
        dt_header.Columns.Add("VendorTermOfPayment", GetType(String))
        dt_header.Columns.Add("VendorCreditDay", GetType(String))
        dt_header.Columns.Add("InventoryName", GetType(String))
        dt_header.Columns.Add("ToInventoryName", GetType(String))
        dt_header.Columns.Add("FromInventoryName", GetType(String))
        dt_header.Columns.Add("VendorFax", GetType(String))
        dt_header.Columns.Add("DueDate", GetType(String))
        dt_header.Columns.Add("InsertBy", GetType(String))
        dt_header.Columns.Add("UpdateBy", GetType(String))
        dt_header.Columns.Add("ApproveBy", GetType(String))
        dt_header.Columns.Add("CancelBy", GetType(String))


        dt_batch.Clear()
        dt_batch.TableName = "dtBatchDataTransfer"
        dt_batch.Columns.Add("BatchGroup", GetType(String))
        dt_batch.Columns.Add("No", GetType(String))
        dt_batch.Columns.Add("MaterialCode", GetType(String))
        dt_batch.Columns.Add("MaterialName", GetType(String))
        dt_batch.Columns.Add("UnitName", GetType(String))
        dt_batch.Columns.Add("ColData1", GetType(String))
        dt_batch.Columns.Add("ColData2", GetType(String))
        dt_batch.Columns.Add("ColData3", GetType(String))
        dt_batch.Columns.Add("ColData4", GetType(String))
        dt_batch.Columns.Add("ColData5", GetType(String))
        dt_batch.Columns.Add("SumAmount", GetType(String))
        dt_batch.Columns.Add("CurrentStock", GetType(String))
        dt_batch.Columns.Add("RemainStock", GetType(String))

        dt_batch_col.Clear()
        dt_batch_col.TableName = "dtBatchTrnasferCol"
        dt_batch_col.Columns.Add("BatchGroup", GetType(String))
        dt_batch_col.Columns.Add("Col1", GetType(String))
        dt_batch_col.Columns.Add("Col2", GetType(String))
        dt_batch_col.Columns.Add("Col3", GetType(String))
        dt_batch_col.Columns.Add("Col4", GetType(String))
        dt_batch_col.Columns.Add("Col5", GetType(String))

        ' Tables are added in the order header, column, batch; the batch tables are added after
        ' the rows are filled.
        ds.Tables.Add(dt_header)


        Dim skipRow As Integer = 0
        Dim cycle As Integer = 0
        Dim newRow As DataRow
        Dim runNo As Integer = 0
        Dim skipColStartIndex As Integer = 0
        Dim colStartIndex As Integer = 0
        Dim l_runNo As Integer = 0

        Dim strMsg As String = ""
        Dim success As Boolean = True

        Dim listInv As New List(Of ListInventory_Data)

        Dim data As New List(Of SummaryMaterialInDocumentMatrixForm_Data)

        Dim currentMatGroup As Integer = 0
        Dim currentMatDept As Integer = 0

        Dim rowMaterialGroup As Integer = 0
        Dim rowMaterialDept As Integer = 0

        Dim rowRef As Integer = 0
        Dim rowBatchNo As Integer = 1

        ' The two arrays are passed as parallel document/shop ID lists. If the call returns False
        ' or no data, the three tables are still returned, just without rows.
        If objInv.SummaryMaterialReport_PrepareFromSelectRequestPrepareBatchReportMatrixForm(requestBatchID, requestBatchShopID, listInv, data, strMsg) Then
            If data.Count > 0 Then
                For i As Integer = 0 To data.Count - 1
                    ' Each item is compared only with the previous one, so a group that shows up
                    ' again later gets a second header row. The tracker starts at 0, so a first
                    ' item with group ID 0 gets no Group row.
                    If currentMatGroup <> data(i).MaterialGroupID Then
                        rowRef = 0

                        newRow = dt_batch.NewRow
                        newRow("BatchGroup") = 1
                        newRow("No") = ""
                        newRow("MaterialCode") = "Group"
                        newRow("MaterialName") = data(i).MaterialGroupName
                        newRow("UnitName") = ""
                        newRow("ColData1") = ""
                        newRow("ColData2") = ""
                        newRow("ColData3") = ""
                        newRow("ColData4") = ""
                        newRow("ColData5") = ""
                        newRow("SumAmount") = ""
                        newRow("CurrentStock") = ""
                        newRow("RemainStock") = ""
                        dt_batch.Rows.Add(newRow)
                    End If

                    ' A dept change adds a Dept row and restarts numbering at 1. A group change
                    ' alone does not. For example, items (G1,D1),(G1,D1),(G1,D2) produce Group,
                    ' Dept, 1, 2, Dept, 1.
                    If currentMatDept <> data(i).MaterialDeptID Then
                        rowRef = 0
                        rowBatchNo = 1

                        newRow = dt_batch.NewRow
                        newRow("BatchGroup") = 1
                        newRow("No") = ""
                        newRow("MaterialCode") = "Dept"
                        newRow("MaterialName") = data(i).MaterialDeptName
                        newRow("UnitName") = ""
                        newRow("ColData1") = ""
                        newRow("ColData2") = ""
                        newRow("ColData3") = ""
                        newRow("ColData4") = ""
                        newRow("ColData5") = ""
                        newRow("SumAmount") = ""
                        newRow("CurrentStock") = ""
                        newRow("RemainStock") = ""
                        dt_batch.Rows.Add(newRow)
                    End If

                    rowRef = 0
                    newRow = dt_batch.NewRow
                    newRow("BatchGroup") = 1
                    ' The running number counts material rows only within the current dept. Group
                    ' and Dept rows leave No empty.
                    newRow("No") = rowBatchNo
                    newRow("MaterialCode") = data(i).MaterialDisplayData.MaterialData.MaterialCode.ToString
                    newRow("MaterialName") = data(i).MaterialDisplayData.MaterialData.MaterialName.ToString
                    newRow("UnitName") = data(i).MaterialDisplayData.MaterialData.UnitLargeName.ToString
                    newRow("ColData1") = ""
                    newRow("ColData2") = ""
                    newRow("ColData3") = ""
                    newRow("ColData4") = ""
                    newRow("ColData5") = ""
                    ' Formats with thousands separators and two decimals under the current
                    ' culture. For example, 1234.5 becomes "1,234.50".
                    newRow("SumAmount") = Format(data(i).MaterialDisplayData.TotalDisplayAmount, "#,##0.00")
                    newRow("CurrentStock") = ""
                    newRow("RemainStock") = ""
                    dt_batch.Rows.Add(newRow)

                    ' These trackers hold the previous item's group and dept IDs for the change
                    ' checks on the next pass.
                    currentMatGroup = data(i).MaterialGroupID
                    currentMatDept = data(i).MaterialDeptID
                    ' Incremented after every material row and reset only at a dept change.
                    rowBatchNo += 1

                Next

            End If
        End If

        ' The column table is added with its schema but no rows.
        ds.Tables.Add(dt_batch_col)
        ds.Tables.Add(dt_batch)
        Return ds
    End Function

    ''' <summary>
    ''' Loads one batch document from the DocumentID and DocumentShopID query values and derives its
    ''' standard materials. If either call returns False, the result is a DataSet with no tables at
    ''' all. A missing or non-numeric ID makes the CInt fail before any call runs.
    ''' </summary>
    Public Function SearchDocumentSummaryPrefinish() As DataSet
        Dim msg As String = ""
        Dim listStandardMaterials As New List(Of PrefinishStandardMaterial_Data)
        Dim data As New DocumentBatch_Data
        Dim ds As New DataSet
        If objInv.Batch_LoadDocumentBatchDetail(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), 0, 0, data, msg) Then

            ' Only the loaded document is passed on. Its materials go to the builder only when
            ' this call succeeds.
            If objInv.PrefinishDocument_StandardMaterialFromDocumentBatch(data, False, True, listStandardMaterials, msg) Then
                ds = GenarateDatasetForPrintBySummaryPrefinish(listStandardMaterials)
            End If
        End If
        Return ds
    End Function

    ''' <summary>
    ''' Produces the same three tables and columns as GenarateDataset, so the same .rpt layout can
    ''' bind to either one. Here there are no Group or Dept rows: each material becomes one numbered
    ''' row.
    ''' </summary>
    Public Function GenarateDatasetForPrintBySummaryPrefinish(ByVal listMaterials As List(Of PrefinishStandardMaterial_Data)) As DataSet
        Dim ds As New DataSet
        Dim dt_header As New DataTable
        Dim dt_batch As New DataTable
        Dim dt_batch_col As New DataTable
        dt_header.Clear()
        dt_header.TableName = "dtDocHeader"
        dt_header.Columns.Add("DocumentTypeName", GetType(String))
        dt_header.Columns.Add("DocumentNumber", GetType(String))
        dt_header.Columns.Add("DocumentRefNumber", GetType(String))
        dt_header.Columns.Add("InvoiceRef", GetType(String))
        dt_header.Columns.Add("DocumentDate", GetType(DateTime))
        dt_header.Columns.Add("DocumentNote", GetType(String))
        dt_header.Columns.Add("VendorCode", GetType(String))
        dt_header.Columns.Add("VendorName", GetType(String))
        dt_header.Columns.Add("VendorAddress1", GetType(String))
        dt_header.Columns.Add("VendorAddress2", GetType(String))
        dt_header.Columns.Add("VendorCity", GetType(String))
        dt_header.Columns.Add("ProvinceName", GetType(String))
        dt_header.Columns.Add("VendorZipCode", GetType(String))
        dt_header.Columns.Add("VendorTelephone", GetType(String))
        dt_header.Columns.Add("VendorTermOfPayment", GetType(String))
        dt_header.Columns.Add("VendorCreditDay", GetType(String))
        dt_header.Columns.Add("InventoryName", GetType(String))
        dt_header.Columns.Add("ToInventoryName", GetType(String))
        dt_header.Columns.Add("FromInventoryName", GetType(String))
        dt_header.Columns.Add("VendorFax", GetType(String))
        dt_header.Columns.Add("DueDate", GetType(String))
        dt_header.Columns.Add("InsertBy", GetType(String))
        dt_header.Columns.Add("UpdateBy", GetType(String))
        dt_header.Columns.Add("ApproveBy", GetType(String))
        dt_header.Columns.Add("CancelBy", GetType(String))


        dt_batch.Clear()
        dt_batch.TableName = "dtBatchDataTransfer"
        dt_batch.Columns.Add("BatchGroup", GetType(String))
        dt_batch.Columns.Add("No", GetType(String))
        dt_batch.Columns.Add("MaterialCode", GetType(String))
        dt_batch.Columns.Add("MaterialName", GetType(String))
        dt_batch.Columns.Add("UnitName", GetType(String))
        dt_batch.Columns.Add("ColData1", GetType(String))
        dt_batch.Columns.Add("ColData2", GetType(String))
        dt_batch.Columns.Add("ColData3", GetType(String))
        dt_batch.Columns.Add("ColData4", GetType(String))
        dt_batch.Columns.Add("ColData5", GetType(String))
        dt_batch.Columns.Add("SumAmount", GetType(String))
        dt_batch.Columns.Add("CurrentStock", GetType(String))
        dt_batch.Columns.Add("RemainStock", GetType(String))

        dt_batch_col.Clear()
        dt_batch_col.TableName = "dtBatchTrnasferCol"
        dt_batch_col.Columns.Add("BatchGroup", GetType(String))
        dt_batch_col.Columns.Add("Col1", GetType(String))
        dt_batch_col.Columns.Add("Col2", GetType(String))
        dt_batch_col.Columns.Add("Col3", GetType(String))
        dt_batch_col.Columns.Add("Col4", GetType(String))
        dt_batch_col.Columns.Add("Col5", GetType(String))

        ds.Tables.Add(dt_header)


        Dim skipRow As Integer = 0
        Dim cycle As Integer = 0
        Dim newRow As DataRow
        Dim runNo As Integer = 0
        Dim skipColStartIndex As Integer = 0
        Dim colStartIndex As Integer = 0
        Dim l_runNo As Integer = 0

        Dim strMsg As String = ""
        Dim success As Boolean = True

        Dim listInv As New List(Of ListInventory_Data)

        Dim data As New List(Of SummaryMaterialInDocumentMatrixForm_Data)

        Dim currentMatGroup As Integer = 0
        Dim currentMatDept As Integer = 0

        Dim rowMaterialGroup As Integer = 0
        Dim rowMaterialDept As Integer = 0

        Dim rowRef As Integer = 0
        Dim rowBatchNo As Integer = 1

        ' Rows keep the list's order and are numbered from 1. For example, three materials give No
        ' values 1, 2 and 3. An empty list leaves the table with no rows.
        For i As Integer = 0 To listMaterials.Count - 1
            newRow = dt_batch.NewRow
            newRow("BatchGroup") = 1
            newRow("No") = i + 1
            newRow("MaterialCode") = listMaterials(i).MaterialData.MaterialCode.ToString
            newRow("MaterialName") = listMaterials(i).MaterialData.MaterialName.ToString
            newRow("UnitName") = listMaterials(i).MaterialData.UnitLargeName.ToString
            newRow("ColData1") = ""
            newRow("ColData2") = ""
            newRow("ColData3") = ""
            newRow("ColData4") = ""
            newRow("ColData5") = ""
            ' Uses the standard amount with the same "#,##0.00" format, so 50 becomes "50.00".
            newRow("SumAmount") = Format(listMaterials(i).StandardDisplayAmount, "#,##0.00")
            newRow("CurrentStock") = ""
            newRow("RemainStock") = ""
            dt_batch.Rows.Add(newRow)

        Next

        ds.Tables.Add(dt_batch_col)
        ds.Tables.Add(dt_batch)
        Return ds
    End Function

    ''' <summary>
    ''' Returns the first index of a five-wide block: 5 × (cycleIndex − 1) for cycleIndex 1 to 40.
    ''' For example, 3 gives 10. Values outside 1 to 40 hit no Case and return 0, the Integer
    ''' default.
    ''' </summary>
    Public Function SetColIndexStart(ByVal cycleIndex As Integer) As Integer
        Dim index_start As Integer
        Select Case cycleIndex
            Case 1
                index_start = 0
            Case 2
                index_start = 5
            Case 3
                index_start = 10
            Case 4
                index_start = 15
            Case 5
                index_start = 20
            Case 6
                index_start = 25
            Case 7
                index_start = 30
            Case 8
                index_start = 35
            Case 9
                index_start = 40
            Case 10
                index_start = 45
            Case 11
                index_start = 50
            Case 12
                index_start = 55
            Case 13
                index_start = 60
            Case 14
                index_start = 65
            Case 15
                index_start = 70
            Case 16
                index_start = 75
            Case 17
                index_start = 80
            Case 18
                index_start = 85
            Case 19
                index_start = 90
            Case 20
                index_start = 95
            Case 21
                index_start = 100
            Case 22
                index_start = 105
            Case 23
                index_start = 110
            Case 24
                index_start = 115
            Case 25
                index_start = 120
            Case 26
                index_start = 125
            Case 27
                index_start = 130
            Case 28
                index_start = 135
            Case 29
                index_start = 140
            Case 30
                index_start = 145
            Case 31
                index_start = 150
            Case 32
                index_start = 155
            Case 33
                index_start = 160
            Case 34
                index_start = 165
            Case 35
                index_start = 170
            Case 36
                index_start = 175
            Case 37
                index_start = 180
            Case 38
                index_start = 185
            Case 39
                index_start = 190
            Case 40
                index_start = 195
        End Select
        Return index_start
    End Function
    ''' <summary>
    ''' Returns the last index of the same five-wide block: 5 × cycleIndex − 1 for cycleIndex 1 to
    ''' 40. For example, 3 gives 14, so with SetColIndexStart the range is 10 to 14. Values outside
    ''' 1 to 40 return 0.
    ''' </summary>
    Public Function SetColIndexEnd(ByVal cycleIndex As Integer) As Integer
        Dim index_end As Integer
        Select Case cycleIndex
            Case 1
                index_end = 4
            Case 2
                index_end = 9
            Case 3
                index_end = 14
            Case 4
                index_end = 19
            Case 5
                index_end = 24
            Case 6
                index_end = 29
            Case 7
                index_end = 34
            Case 8
                index_end = 39
            Case 9
                index_end = 44
            Case 10
                index_end = 49
            Case 11
                index_end = 54
            Case 12
                index_end = 59
            Case 13
                index_end = 64
            Case 14
                index_end = 69
            Case 15
                index_end = 74
            Case 16
                index_end = 79
            Case 17
                index_end = 84
            Case 18
                index_end = 89
            Case 19
                index_end = 94
            Case 20
                index_end = 99
            Case 21
                index_end = 104
            Case 22
                index_end = 109
            Case 23
                index_end = 114
            Case 24
                index_end = 119
            Case 25
                index_end = 124
            Case 26
                index_end = 129
            Case 27
                index_end = 134
            Case 28
                index_end = 139
            Case 29
                index_end = 144
            Case 30
                index_end = 149
            Case 31
                index_end = 154
            Case 32
                index_end = 159
            Case 33
                index_end = 164
            Case 34
                index_end = 169
            Case 35
                index_end = 174
            Case 36
                index_end = 179
            Case 37
                index_end = 184
            Case 38
                index_end = 189
            Case 39
                index_end = 194
            Case 40
                index_end = 199
        End Select
        Return index_end
    End Function

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Closes the connection opened in Page_Load. Unload runs after the export has written the
        ' response.
        objCnn.Close()
    End Sub
End Class
