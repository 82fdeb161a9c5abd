Namespace POSInventoryPOROModule
    Public Class RequestAndPrepareBatch_Data
    End Class

    Public Class ListInventory_Data
        Public InventoryID As Integer
        Public InventoryName As String
    End Class

    Public Class Material_Data
        Public MaterialID As Integer
        Public MaterialCode As String
        Public MaterialName As String
        Public UnitLargeName As String
    End Class

    Public Class MaterialDisplay_Data
        Public MaterialData As Material_Data
        Public TotalDisplayAmount As Decimal
    End Class

    Public Class SummaryMaterialInDocumentMatrixForm_Data
        Public MaterialGroupID As Integer
        Public MaterialGroupName As String
        Public MaterialDeptID As Integer
        Public MaterialDeptName As String
        Public MaterialDisplayData As MaterialDisplay_Data
    End Class

    Public Class PrefinishStandardMaterial_Data
        Public MaterialData As Material_Data
        Public StandardDisplayAmount As Decimal
    End Class

    ''' <summary>
    ''' One document line: ProductMaterialID is docdetail's MaterialID, and Amount is the stored
    ''' small-unit amount, which the recipe expansion multiplies by each recipe amount.
    ''' </summary>
    Public Class DocumentBatchDetail_Data
        Public ProductMaterialID As Integer
        Public Amount As Decimal
    End Class

    Public Class DocumentBatch_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        ''' <summary>
        ''' Created empty with the object, so Batch_LoadDocumentBatchDetail can append to it
        ''' directly; lines already present are kept.
        ''' </summary>
        Public DetailData As New List(Of DocumentBatchDetail_Data)
    End Class

    ' Amounts are stored in a material's small unit; display amounts are in its large unit.
    Public Class POSInventoryPOROModule
        Private ReadOnly objDB As POSMySQL.POSControl.CDBUtil
        ''' <summary>
        ''' An already opened connection that every query of the class goes through; the class
        ''' neither opens nor closes it, so its lifetime belongs to the caller.
        ''' </summary>
        Private ReadOnly objCnn As MySqlConnection

        ''' <summary>
        ''' Stores the helper and the connection that the methods query through.
        ''' </summary>
        Public Sub New(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
        End Sub

        ' One entry per material with its amount summed over the chosen documents, ordered by group, dept and code;
        ' listInv gets the inventories of those documents.
        Public Function SummaryMaterialReport_PrepareFromSelectRequestPrepareBatchReportMatrixForm(ByVal docIDs() As Integer, ByVal docShopIDs() As Integer, ByVal listInv As List(Of ListInventory_Data), ByVal data As List(Of SummaryMaterialInDocumentMatrixForm_Data), ByRef strMsg As String) As Boolean
            Try
                Dim values As New List(Of Object)
                Dim conditions As New List(Of String)
                ' Each document adds one parenthesised pair whose placeholder numbers come from
                ' values.Count before the two Adds; for docIDs {901, 902} and docShopIDs {1, 1}
                ' this gives (DocumentID = @p0 AND ShopID = @p1) OR (DocumentID = @p2 AND ShopID =
                ' @p3) with values 901, 1, 902, 1. docShopIDs must be at least as long as docIDs,
                ' or the indexing throws and the method returns False.
                For i As Integer = 0 To docIDs.Length - 1
                    conditions.Add("(DocumentID = @p" & values.Count & " AND ShopID = @p" & values.Count + 1 & ")")
                    values.Add(docIDs(i))
                    values.Add(docShopIDs(i))
                Next
                ' The same clause and the same values array serve both queries below; with no
                ' documents the clause ends at WHERE, the SQL cannot run, and the catch returns
                ' False.
                Dim whereDocs As String = " WHERE " & String.Join(" OR ", conditions)

                ' DISTINCT lists an inventory once even when several of the chosen documents
                ' belong to it.
                For Each row As DataRow In objDB.List("SELECT DISTINCT i.InventoryID, i.InventoryName FROM document d INNER JOIN inventory i ON i.InventoryID = d.InventoryID" &
                                                      whereDocs & " ORDER BY i.InventoryID", objCnn, values.ToArray()).Rows
                    listInv.Add(New ListInventory_Data With {.InventoryID = row("InventoryID"), .InventoryName = row("InventoryName")})
                Next

                ' Grouping by material sums its lines across all chosen documents, and the sum is
                ' divided by UnitLargeRatio to give the large unit: lines of 300 and 450 with a
                ' ratio of 1000 give 750 / 1000 = 0.75.
                For Each row As DataRow In objDB.List("SELECT m.MaterialID, m.MaterialCode, m.MaterialName, m.UnitLargeName, m.MaterialGroupID, g.MaterialGroupName, m.MaterialDeptID, p.MaterialDeptName," &
                                                      " SUM(l.Amount) / m.UnitLargeRatio AS DisplayAmount FROM docdetail l INNER JOIN materials m ON m.MaterialID = l.MaterialID" &
                                                      " INNER JOIN materialgroup g ON g.MaterialGroupID = m.MaterialGroupID INNER JOIN materialdept p ON p.MaterialDeptID = m.MaterialDeptID" & whereDocs &
                                                      " GROUP BY m.MaterialID, m.MaterialCode, m.MaterialName, m.UnitLargeName, m.UnitLargeRatio, m.MaterialGroupID, g.MaterialGroupName, m.MaterialDeptID, p.MaterialDeptName" &
                                                      " ORDER BY m.MaterialGroupID, m.MaterialDeptID, m.MaterialCode", objCnn, values.ToArray()).Rows
                    ' Entries are appended in the query's group, dept and code order, after
                    ' anything data already holds.
                    data.Add(New SummaryMaterialInDocumentMatrixForm_Data With {
                        .MaterialGroupID = row("MaterialGroupID"), .MaterialGroupName = row("MaterialGroupName"),
                        .MaterialDeptID = row("MaterialDeptID"), .MaterialDeptName = row("MaterialDeptName"),
                        .MaterialDisplayData = New MaterialDisplay_Data With {.MaterialData = ReadMaterial(row), .TotalDisplayAmount = row("DisplayAmount")}})
                Next
                Return True
            Catch ex As Exception
                strMsg = ex.Message
                Return False
            End Try
        End Function

        ' Loads a batch document with its lines; documentTypeID and inventoryID, where not 0, narrow it to that type and inventory.
        Public Function Batch_LoadDocumentBatchDetail(ByVal documentID As Integer, ByVal documentShopID As Integer, ByVal documentTypeID As Integer, ByVal inventoryID As Integer, ByVal data As DocumentBatch_Data, ByRef msg As String) As Boolean
            Try
                ' A 0 in @p2 or @p3 makes that condition true and so drops that filter; with
                ' documentTypeID 0 and inventoryID 5, only the inventory is checked besides the ID
                ' and the shop.
                If objDB.List("SELECT DocumentID FROM document WHERE DocumentID = @p0 AND ShopID = @p1 AND (@p2 = 0 OR DocumentTypeID = @p2) AND (@p3 = 0 OR InventoryID = @p3)",
                              objCnn, documentID, documentShopID, documentTypeID, inventoryID).Rows.Count = 0 Then
                    ' Returns before data is touched, so a missing document leaves data unchanged.
                    msg = "Document not found"
                    Return False
                End If
                data.DocumentID = documentID
                data.DocumentShopID = documentShopID
                ' Lines are appended, so loading into the same object twice repeats them.
                For Each row As DataRow In objDB.List("SELECT MaterialID, Amount FROM docdetail WHERE DocumentID = @p0 AND ShopID = @p1", objCnn, documentID, documentShopID).Rows
                    data.DetailData.Add(New DocumentBatchDetail_Data With {.ProductMaterialID = row("MaterialID"), .Amount = row("Amount")})
                Next
                Return True
            Catch ex As Exception
                msg = ex.Message
                Return False
            End Try
        End Function

        ' The materials that the batch's products need by their standard recipes; mergeSameMaterial sums the lines of one material.
        ' loadCurrentStock: this schema keeps no stock, and no caller asks for it.
        Public Function PrefinishDocument_StandardMaterialFromDocumentBatch(ByVal data As DocumentBatch_Data, ByVal loadCurrentStock As Boolean, ByVal mergeSameMaterial As Boolean, ByVal listMaterials As List(Of PrefinishStandardMaterial_Data), ByRef msg As String) As Boolean
            Try
                ' A product line with no standard recipe rows adds nothing to listMaterials.
                For Each line As DocumentBatchDetail_Data In data.DetailData
                    For Each row As DataRow In objDB.List("SELECT m.MaterialID, m.MaterialCode, m.MaterialName, m.UnitLargeName, r.Amount, m.UnitLargeRatio" &
                                                          " FROM standardrecipe r INNER JOIN materials m ON m.MaterialID = r.MaterialID WHERE r.ProductMaterialID = @p0 ORDER BY m.MaterialCode",
                                                          objCnn, line.ProductMaterialID).Rows
                        Dim material As Material_Data = ReadMaterial(row)
                        ' With mergeSameMaterial False the predicate is always False, so each
                        ' recipe row gets a new entry; with it True, any matching entry counts,
                        ' including entries that listMaterials held before the call.
                        Dim found As PrefinishStandardMaterial_Data = listMaterials.Find(Function(m) mergeSameMaterial AndAlso m.MaterialData.MaterialID = material.MaterialID)
                        If found Is Nothing Then
                            found = New PrefinishStandardMaterial_Data With {.MaterialData = material}
                            listMaterials.Add(found)
                        End If
                        ' Product amount times recipe amount gives small units, and dividing by
                        ' UnitLargeRatio gives the large unit: 2 × 250 / 1000 = 0.5 is added to
                        ' the entry.
                        found.StandardDisplayAmount += line.Amount * row("Amount") / row("UnitLargeRatio")
                    Next
                Next
                Return True
            Catch ex As Exception
                msg = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds the material from the four columns that both the summary query and the recipe
        ''' query select under these names.
        ''' </summary>
        Private Shared Function ReadMaterial(ByVal row As DataRow) As Material_Data
            Return New Material_Data With {.MaterialID = row("MaterialID"), .MaterialCode = row("MaterialCode"), .MaterialName = row("MaterialName"), .UnitLargeName = row("UnitLargeName")}
        End Function
    End Class
End Namespace
