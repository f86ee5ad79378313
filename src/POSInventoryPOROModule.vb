Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule

    ''' <summary>
    ''' In-memory copy of one document row and its lines, keyed by DocumentID together with
    ''' DocumentShopID; LoadDocumentDetail rebuilds it from the database after each change.
    ''' </summary>
    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentType As Integer
        Public DocumentTypeName As String = ""
        Public DocumentNumber As String = ""
        Public DocumentDate As Date
        Public DueDate As Date
        Public DocumentNote As String = ""
        Public DocumentInventoryID As Integer
        ''' <summary>
        ''' -1 marks an object with no stored document behind it, which
        ''' SearchWorkingDocumentForThisStaff returns when nothing is open; line edits refuse it
        ''' because they need status 1.
        ''' </summary>
        Public DocumentStatus As Integer = -1
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        Public ApproveDocStaffID As Integer
        Public CancelStaffID As Integer
        ''' <summary>
        ''' Starts empty for each instance, and LoadDocumentDetail fills a fresh object, so a reload
        ''' never doubles the lines.
        ''' </summary>
        Public DocDetailList As New List(Of DocDetail_Data)
    End Class

    ''' <summary>
    ''' DocDetailID is the line's 1-based position in the document, kept gapless by DeleteDocDetail;
    ''' Amount is in the unit UnitID, not in the material's small unit.
    ''' </summary>
    Public Class DocDetail_Data
        Public DocDetailID As Integer
        Public MaterialID As Integer
        Public MaterialCode As String
        Public MaterialName As String
        Public UnitID As Integer
        Public UnitName As String
        Public Amount As Decimal
        Public ExtraText1 As String
    End Class

    Public Class DocumentTypeProperty_Data
        ''' <summary>
        ''' Stays 0 when the document type is not found.
        ''' </summary>
        Public NewDocumentOnlyFromTemplate As Integer
    End Class

    ''' <summary>
    ''' AddAmount and AddUnitLargeID are filled from the document's existing line for the material,
    ''' if there is one.
    ''' </summary>
    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialName As String
        Public AddAmount As Decimal
        Public AddUnitLargeID As Integer
    End Class

    Public Class ListInventory_Data
        Public InventoryID As Integer
        Public InventoryName As String
    End Class

    Public Class AddReduceDocumentType_Data
        Public DocumentTypeID As Integer
        Public DocumentTypeName As String
    End Class

    ''' <summary>
    ''' For the chosen unit, a line's small-unit amount is amount × UnitSmallRatio / UnitLargeRatio,
    ''' as SaveDocDetail computes it.
    ''' </summary>
    Public Class MaterialUnitForDocDetail_Data
        Public UnitLargeID As Integer
        Public UnitLargeName As String
        Public UnitLargeRatio As Decimal
        Public UnitSmallRatio As Decimal
        Public DefaultPrice As Decimal
        Public IsDefault As Boolean
    End Class

    ''' <summary>
    ''' One material whose requested small-unit total exceeds the stock on hand.
    ''' </summary>
    Public Class MaterialTransferAndCurrentAmount_Data
        Public MaterialID As Integer
        Public TransferAmount As Decimal
        Public CurrentAmount As Decimal
    End Class

    ''' <summary>
    ''' Holds the data helper, an open connection owned by the caller, the acting staff, a default
    ''' inventory and the language. A document goes through creation (status 0), a save of its
    ''' header (1) and line edits, then approval (2) or cancel (99).
    ''' </summary>
    Public Class POSInventoryPOROModule
        Private objDB As CDBUtil
        Private objCnn As MySqlConnection
        Private staffID As Integer
        Private invID As Integer
        Private langID As Integer

        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.invID = invID
            Me.langID = langID
        End Sub

        Private Function DocumentTypeNameColumn() As String
            ' langID 1 reads the English name column and any other value reads the default one;
            ' the result is a fixed column name joined into SQL text.
            Return If(langID = 1, "DocumentTypeNameEN", "DocumentTypeName")
        End Function

        Public Function HasTemplateForThisDocumentType(ByVal docTypeID As Integer) As Boolean
            Dim dt As DataTable = objDB.List("SELECT HasTemplate FROM documenttype WHERE DocumentTypeID = @p0", objCnn, docTypeID)
            ' Also False when the type does not exist.
            Return dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0)("HasTemplate")) <> 0
        End Function

        Public Function GetDocumentTypePropertyData(ByVal docTypeID As Integer) As DocumentTypeProperty_Data
            Dim propertyData As New DocumentTypeProperty_Data
            Dim dt As DataTable = objDB.List("SELECT NewDocumentOnlyFromTemplate FROM documenttype WHERE DocumentTypeID = @p0", objCnn, docTypeID)
            If dt.Rows.Count > 0 Then
                propertyData.NewDocumentOnlyFromTemplate = CInt(dt.Rows(0)("NewDocumentOnlyFromTemplate"))
            End If
            Return propertyData
        End Function

        Private Function ListInventory(ByVal exceptInvID As Integer) As List(Of ListInventory_Data)
            Dim listInvData As New List(Of ListInventory_Data)
            ' Inventories are productlevel rows, read through the shared Shops code with a role of
            ' 0.
            For Each shop As ClsWebInventory.Shop_Data In ClsWebInventory.Shops.GetToInventoryView(objDB, objCnn, exceptInvID, 0)
                listInvData.Add(New ListInventory_Data With {.InventoryID = shop.ProductLevelID, .InventoryName = shop.ProductLevelName})
            Next
            Return listInvData
        End Function

        Public Sub ListInventoryName(ByVal staffRoleID As Integer, ByVal docTypeID As Integer, ByRef listInvData As List(Of ListInventory_Data), ByRef resultText As String)
            ' Every inventory is listed whatever the role or document type.
            listInvData = ListInventory(0)
        End Sub

        Public Sub ListInventoryViewForSelectInventory(ByVal fromInvID As Integer, ByVal docTypeID As Integer, ByRef listInvData As List(Of ListInventory_Data), ByRef resultText As String)
            listInvData = ListInventory(fromInvID)
        End Sub

        Private Function ListDocumentType(ByVal addToStock As Boolean) As List(Of AddReduceDocumentType_Data)
            Dim listDocType As New List(Of AddReduceDocumentType_Data)
            ' MySQL evaluates MovementInStock = 1 to 1 or 0 and compares that with addToStock, so
            ' True lists the types that add to stock and False lists the rest. A type whose
            ' MovementInStock is NULL gives NULL and appears in neither list.
            For Each row As DataRow In objDB.List("SELECT DocumentTypeID, " & DocumentTypeNameColumn() & " AS DocumentTypeName FROM documenttype WHERE (MovementInStock = 1) = @p0 ORDER BY DocumentTypeID", objCnn, addToStock).Rows
                listDocType.Add(New AddReduceDocumentType_Data With {.DocumentTypeID = CInt(row("DocumentTypeID")), .DocumentTypeName = row("DocumentTypeName").ToString})
            Next
            Return listDocType
        End Function

        Public Sub AddReduce_ListAddDocumentType(ByVal docData As Document_Data, ByRef listDocType As List(Of AddReduceDocumentType_Data), ByRef resultText As String)
            listDocType = ListDocumentType(True)
        End Sub

        Public Sub AddReduce_ListReduceDocumentType(ByVal docData As Document_Data, ByRef listDocType As List(Of AddReduceDocumentType_Data), ByRef resultText As String)
            listDocType = ListDocumentType(False)
        End Sub

        Private Function StaffRight(ByVal rightColumn As String) As Boolean
            ' rightColumn is joined into the SQL text, so it must be a staffrole column name; the
            ' three callers below pass fixed ones. A missing staff or role, or a value of 0, means
            ' the right is not held.
            Dim dt As DataTable = objDB.List("SELECT r." & rightColumn & " FROM staffs s INNER JOIN staffrole r ON r.StaffRoleID = s.StaffRoleID WHERE s.StaffID = @p0", objCnn, staffID)
            Return dt.Rows.Count > 0 AndAlso CInt(dt.Rows(0)(0)) <> 0
        End Function

        Public Function StaffCanPODocument() As Boolean
            Return StaffRight("CanPODocument")
        End Function

        Public Function StaffCanApproveDocument() As Boolean
            Return StaffRight("CanApproveDocument")
        End Function

        Public Function StaffCanCancelDocument() As Boolean
            Return StaffRight("CanCancelDocument")
        End Function

        Public Function AddReduce_NewDocument(ByVal docTypeID As Integer, ByVal invID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' The cross join yields a row only when both the type and the inventory exist.
            If objDB.List("SELECT DocumentTypeID FROM documenttype, productlevel WHERE DocumentTypeID = @p0 AND ProductLevelID = @p1", objCnn, docTypeID, invID).Rows.Count = 0 Then
                resultText = "No document type " & docTypeID & " or inventory " & invID
                Return False
            End If
            ' IDs count per ShopID: with a highest DocumentID of 41 in shop 5 the new one is 42,
            ' and a shop with no documents starts at 1.
            Dim docID As Integer = CInt(objDB.List("SELECT IFNULL(MAX(DocumentID), 0) + 1 FROM document WHERE ShopID = @p0", objCnn, invID).Rows(0)(0))
            ' The number is type-inventory-ID with the ID padded to five digits, so type 3,
            ' inventory 5 and ID 42 give "3-5-00042". ShopID and InventoryID both take invID
            ' through @p1, the date is today and the status is 0.
            objDB.sqlExecute("INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, InventoryID, DocumentStatus, InsertStaffID, InsertDate)" &
                             " VALUES (@p0, @p1, @p2, @p3, CURDATE(), @p1, 0, @p4, NOW())",
                             objCnn, docID, invID, docTypeID, docTypeID & "-" & invID & "-" & docID.ToString("00000"), staffID)
            ' Reloading fills docData from the stored row, so the caller sees the generated ID and
            ' number.
            Return LoadDocumentDetail(docID, invID, False, 0, 0, docData, resultText)
        End Function

        Public Function SaveTransferOrRequestDocumentDataIntoDB(ByRef docData As Document_Data, ByVal invID As Integer, ByVal toInvID As Integer, ByVal docDate As Date, ByVal note As String, ByVal dueDate As Date, ByVal invoiceNo As String, ByRef resultText As String) As Boolean
            ' The status guard lets only new (0) or saved (1) documents change, and a save always
            ' moves them to 1. A DueDate equal to Nothing is stored as NULL.
            If objDB.sqlExecute("UPDATE document SET InventoryID = @p0, ToInventoryID = @p1, DocumentDate = @p2, DocumentNote = @p3, DueDate = @p4, InvoiceRef = @p5," &
                                " DocumentStatus = 1, UpdateStaffID = @p6, UpdateDate = NOW() WHERE DocumentID = @p7 AND ShopID = @p8 AND DocumentStatus IN (0, 1)",
                                objCnn, invID, toInvID, docDate, note, If(dueDate = Nothing, CObj(DBNull.Value), dueDate), invoiceNo, staffID, docData.DocumentID, docData.DocumentShopID) = 0 Then
                resultText = "Document " & docData.DocumentNumber & " can no longer be changed"
                Return False
            End If
            ' The key stays DocumentID with DocumentShopID even when InventoryID changes here,
            ' since ShopID is not updated.
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        ''' <summary>
        ''' Replaces docData with a new object when the document exists; if it does not, docData is
        ''' left as passed and False is returned.
        ''' </summary>
        Public Function LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal flag As Boolean, ByVal oldDocID As Integer, ByVal oldShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = objDB.List("SELECT d.*, t." & DocumentTypeNameColumn() & " AS DocumentTypeName FROM document d INNER JOIN documenttype t ON t.DocumentTypeID = d.DocumentTypeID" &
                                             " WHERE d.DocumentID = @p0 AND d.ShopID = @p1", objCnn, docID, shopID)
            If dt.Rows.Count = 0 Then
                resultText = "Document not found"
                Return False
            End If
            Dim row As DataRow = dt.Rows(0)
            docData = New Document_Data
            docData.DocumentID = docID
            docData.DocumentShopID = shopID
            docData.DocumentType = CInt(row("DocumentTypeID"))
            docData.DocumentTypeName = row("DocumentTypeName").ToString
            docData.DocumentNumber = row("DocumentNumber").ToString
            docData.DocumentDate = CDate(row("DocumentDate"))
            ' A NULL DueDate leaves the Date default, which the save step turns back into NULL.
            If Not IsDBNull(row("DueDate")) Then
                docData.DueDate = CDate(row("DueDate"))
            End If
            docData.DocumentNote = row("DocumentNote").ToString
            docData.DocumentInventoryID = CInt(row("InventoryID"))
            docData.DocumentStatus = CInt(row("DocumentStatus"))
            docData.InsertStaffID = CInt(row("InsertStaffID"))
            docData.UpdateStaffID = CInt(row("UpdateStaffID"))
            docData.ApproveDocStaffID = CInt(row("ApproveStaffID"))
            docData.CancelStaffID = CInt(row("CancelStaffID"))

            ' Inner joins drop any line whose material or unit row is missing. Lines come in
            ' DocDetailID order, so list position i holds line i + 1.
            For Each line As DataRow In objDB.List("SELECT dd.*, m.MaterialCode, m.MaterialName, u.UnitLargeName FROM docdetail dd" &
                                                   " INNER JOIN material m ON m.MaterialID = dd.ProductID INNER JOIN unitlarge u ON u.UnitLargeID = dd.UnitLargeID" &
                                                   " WHERE dd.DocumentID = @p0 AND dd.ShopID = @p1 ORDER BY dd.DocDetailID", objCnn, docID, shopID).Rows
                docData.DocDetailList.Add(New DocDetail_Data With {.DocDetailID = CInt(line("DocDetailID")), .MaterialID = CInt(line("ProductID")),
                    .MaterialCode = line("MaterialCode").ToString, .MaterialName = line("MaterialName").ToString, .UnitID = CInt(line("UnitLargeID")),
                    .UnitName = line("UnitLargeName").ToString, .Amount = CDec(line("ProductAmount")), .ExtraText1 = line("ExtraText1").ToString})
            Next
            Return True
        End Function

        Public Function SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal docTypeID As Integer, ByRef foundDocument As Boolean, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Picks the newest open document (status 0 or 1) that the given staff created for this
            ' type, ordered by InsertDate and then DocumentID.
            Dim dt As DataTable = objDB.List("SELECT DocumentID, ShopID FROM document WHERE InsertStaffID = @p0 AND DocumentTypeID = @p1 AND DocumentStatus IN (0, 1)" &
                                             " ORDER BY InsertDate DESC, DocumentID DESC LIMIT 1", objCnn, staffID, docTypeID)
            foundDocument = dt.Rows.Count > 0
            If foundDocument Then
                Return LoadDocumentDetail(CInt(dt.Rows(0)("DocumentID")), CInt(dt.Rows(0)("ShopID")), False, 0, 0, docData, resultText)
            End If
            ' With nothing open the call still returns True: foundDocument is False, and docData
            ' is an empty document on the module's inventory with status -1.
            docData = New Document_Data With {.DocumentShopID = invID, .DocumentInventoryID = invID}
            Return True
        End Function

        Public Function CancelDocument(ByRef docData As Document_Data, ByVal staffID As Integer, ByRef resultText As String) As Boolean
            ' Sets status 99 whatever the current status and returns True; docData is updated in
            ' place rather than reloaded.
            objDB.sqlExecute("UPDATE document SET DocumentStatus = 99, CancelStaffID = @p0, CancelDate = NOW() WHERE DocumentID = @p1 AND ShopID = @p2",
                             objCnn, staffID, docData.DocumentID, docData.DocumentShopID)
            docData.DocumentStatus = 99
            docData.CancelStaffID = staffID
            Return True
        End Function

        Public Function CancelDocument(ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Cancels as the staff the module was created for.
            Return CancelDocument(docData, staffID, resultText)
        End Function

        Public Function Document_CheckValidDateForApproveDocument(ByVal docData As Document_Data, ByRef newDate As Date, ByRef resultText As String) As Boolean
            ' The date is never moved: newDate is the document date, and the check passes for
            ' today or earlier by the server's clock.
            newDate = docData.DocumentDate
            If docData.DocumentDate.Date > Date.Today Then
                resultText = "The document date is after today: it can be approved from " & docData.DocumentDate.ToString("dd/MM/yyyy")
                Return False
            End If
            Return True
        End Function

        Public Function CheckMaterialInStockEnoughForTransferDocument(ByVal docData As Document_Data, ByRef listShort As List(Of MaterialTransferAndCurrentAmount_Data)) As Boolean
            ' Totals each material over all its lines in the small unit and compares the total
            ' with today's stock in the document's inventory. Lines of 4 and 6 against a stock of
            ' 7 add an entry of 10 and 7. A material with no stock row counts as 0.
            For Each row As DataRow In objDB.List("SELECT ProductID, SUM(UnitSmallAmount) AS Amount FROM docdetail WHERE DocumentID = @p0 AND ShopID = @p1 GROUP BY ProductID",
                                                  objCnn, docData.DocumentID, docData.DocumentShopID).Rows
                Dim dtStock As DataTable = ClsWebInventory.Documents.CreateDummyCurrentStockByMaterial(objDB, objCnn, Date.Today, Date.Today, docData.DocumentInventoryID, CInt(row("ProductID")))
                Dim currentAmount As Decimal = 0
                If dtStock.Rows.Count > 0 Then
                    currentAmount = CDec(dtStock.Rows(0)("qty"))
                End If
                If CDec(row("Amount")) > currentAmount Then
                    listShort.Add(New MaterialTransferAndCurrentAmount_Data With {.MaterialID = CInt(row("ProductID")), .TransferAmount = CDec(row("Amount")), .CurrentAmount = currentAmount})
                End If
            Next
            ' The result counts entries already in listShort, so the caller must pass an empty
            ' list that is not Nothing.
            Return listShort.Count = 0
        End Function

        Public Function AddReduce_ApproveDocumentData(ByRef docData As Document_Data, ByVal newDate As Date, ByVal staffID As Integer, ByRef resultText As String) As Boolean
            ' Only a saved document (status 1) is approved, and it takes newDate as its date.
            ' docData gets the new status and approver in place; its other fields keep the values
            ' loaded earlier.
            If objDB.sqlExecute("UPDATE document SET DocumentStatus = 2, DocumentDate = @p0, ApproveStaffID = @p1, ApproveDate = NOW() WHERE DocumentID = @p2 AND ShopID = @p3 AND DocumentStatus = 1",
                                objCnn, newDate, staffID, docData.DocumentID, docData.DocumentShopID) = 0 Then
                resultText = "Only a saved document can be approved"
                Return False
            End If
            docData.DocumentStatus = 2
            docData.ApproveDocStaffID = staffID
            Return True
        End Function

        Public Sub Material_GetMaterialByCode(ByVal materialCode As String, ByVal docData As Document_Data, ByRef listMaterial As List(Of ListMaterialDetail_Data), ByRef resultText As String)
            ' Every material with the code is appended to listMaterial, which must already exist.
            ' For a material already on the document, the first matching line prefills the amount
            ' and unit.
            For Each row As DataRow In objDB.List("SELECT MaterialID, MaterialName FROM material WHERE MaterialCode = @p0", objCnn, materialCode).Rows
                Dim material As New ListMaterialDetail_Data With {.MaterialID = CInt(row("MaterialID")), .MaterialName = row("MaterialName").ToString}
                For Each line As DocDetail_Data In docData.DocDetailList
                    If line.MaterialID = material.MaterialID Then
                        material.AddAmount = line.Amount
                        material.AddUnitLargeID = line.UnitID
                        Exit For
                    End If
                Next
                listMaterial.Add(material)
            Next
        End Sub

        Public Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal docData As Document_Data, ByVal docDetailID As Integer, ByVal materialID As Integer, ByVal flag As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            Dim listUnits As New List(Of MaterialUnitForDocDetail_Data)
            ' The result depends only on materialID: units come in UnitLargeID order, and
            ' IsDefault is true for any nonzero value.
            For Each row As DataRow In objDB.List("SELECT mu.*, u.UnitLargeName FROM materialunitlarge mu INNER JOIN unitlarge u ON u.UnitLargeID = mu.UnitLargeID" &
                                                  " WHERE mu.MaterialID = @p0 ORDER BY mu.UnitLargeID", objCnn, materialID).Rows
                listUnits.Add(New MaterialUnitForDocDetail_Data With {.UnitLargeID = CInt(row("UnitLargeID")), .UnitLargeName = row("UnitLargeName").ToString,
                    .UnitLargeRatio = CDec(row("UnitLargeRatio")), .UnitSmallRatio = CDec(row("UnitSmallRatio")), .DefaultPrice = CDec(row("DefaultPrice")), .IsDefault = CInt(row("IsDefault")) <> 0})
            Next
            Return listUnits
        End Function

        'writes the line docDetailID: its amount in the unit and, for the stock, in the material's small unit
        Private Function SaveDocDetail(ByRef docData As Document_Data, ByVal docDetailID As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            ' Lines are written only in status 1, so a document just created (0) must first be
            ' saved through SaveTransferOrRequestDocumentDataIntoDB.
            If docData.DocumentStatus <> 1 Then
                resultText = "Save the document before its lines"
                Return False
            End If
            Dim dt As DataTable = objDB.List("SELECT UnitLargeRatio, UnitSmallRatio FROM materialunitlarge WHERE MaterialID = @p0 AND UnitLargeID = @p1", objCnn, materialID, unitID)
            If dt.Rows.Count = 0 Then
                resultText = "Unit " & unitID & " is not a unit of this material"
                Return False
            End If
            ' For a box with UnitLargeRatio 1 and UnitSmallRatio 12, an amount of 2 stores 24
            ' small units; a UnitLargeRatio of 0 would raise a DivideByZeroException.
            Dim smallAmount As Decimal = amount * CDec(dt.Rows(0)("UnitSmallRatio")) / CDec(dt.Rows(0)("UnitLargeRatio"))
            ' REPLACE replaces a row that shares a primary or unique key with the new one and
            ' otherwise inserts, which lets adding and updating share this call.
            objDB.sqlExecute("REPLACE INTO docdetail (DocDetailID, DocumentID, ShopID, ProductID, UnitLargeID, ProductAmount, UnitSmallAmount) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                             objCnn, docDetailID, docData.DocumentID, docData.DocumentShopID, materialID, unitID, amount, smallAmount)
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        Public Function AddDocDetailForTransferRequest(ByRef docData As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            Return SaveDocDetail(docData, docData.DocDetailList.Count + 1, materialID, amount, unitID, resultText)
        End Function

        Public Function UpdateDocDetailForTransferRequest(ByRef docData As Document_Data, ByVal index As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            ' index is the 0-based list position. Line IDs equal position + 1 because lines load
            ' in DocDetailID order and stay gapless.
            If index < 0 Or index >= docData.DocDetailList.Count Then
                resultText = "No line " & index + 1
                Return False
            End If
            Return SaveDocDetail(docData, index + 1, materialID, amount, unitID, resultText)
        End Function

        Public Function DeleteDocDetail(ByVal docDetailIDs() As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' The same status-1 rule applies as for writing lines; an ID that is not on the
            ' document deletes nothing.
            If docData.DocumentStatus <> 1 Then
                resultText = "Lines of this document can no longer be changed"
                Return False
            End If
            For Each docDetailID As Integer In docDetailIDs
                objDB.sqlExecute("DELETE FROM docdetail WHERE DocDetailID = @p0 AND DocumentID = @p1 AND ShopID = @p2", objCnn, docDetailID, docData.DocumentID, docData.DocumentShopID)
            Next
            'the lines left are numbered 1..n again, in their order
            Dim newID As Integer = 0
            For Each row As DataRow In objDB.List("SELECT DocDetailID FROM docdetail WHERE DocumentID = @p0 AND ShopID = @p1 ORDER BY DocDetailID", objCnn, docData.DocumentID, docData.DocumentShopID).Rows
                newID += 1
                objDB.sqlExecute("UPDATE docdetail SET DocDetailID = @p0 WHERE DocDetailID = @p1 AND DocumentID = @p2 AND ShopID = @p3",
                                 objCnn, newID, row("DocDetailID"), docData.DocumentID, docData.DocumentShopID)
            Next
            ' Reloads so that docData's list and IDs match the new numbering.
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

    End Class

End Namespace
