Imports System.IO
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule

'The rules the page's jobs rest on, through the document module on inventory 2 (the page's tests work on inventory 1).
Public Class RuleTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so each test gets its
    ''' own connection and closes it.
    ''' </summary>
    Private ReadOnly cnn As MySqlConnection = Db.Connect()
    Private ReadOnly objInv As New POSInventoryPOROModule.POSInventoryPOROModule(New CDBUtil, cnn, 1, 2, 1)
    ''' <summary>
    ''' Receives the module's messages. Approve passes it to Assert so that a failed approval shows
    ''' the reason.
    ''' </summary>
    Private resultText As String = ""

    Public Sub Dispose() Implements IDisposable.Dispose
        cnn.Close()
    End Sub

    'a saved document of that type in inventory 2, with lines of (materialID, amount, unitID)
    Private Function SavedDocument(ByVal docTypeID As Integer, ByVal documentDate As Date, ByVal ParamArray lines() As Integer) As Document_Data
        ' The first call fills docData. Every later call works on that same object.
        Dim docData As Document_Data = Nothing
        Assert.True(objInv.AddReduce_NewDocument(docTypeID, 2, docData, resultText))
        Assert.True(objInv.SaveTransferOrRequestDocumentDataIntoDB(docData, 2, 0, documentDate, "rule", Nothing, "", resultText))
        ' The ParamArray is read in triples of material, amount and unit, so callers must pass a
        ' multiple of three values.
        For i As Integer = 0 To lines.Length - 1 Step 3
            Assert.True(objInv.AddDocDetailForTransferRequest(docData, lines(i), lines(i + 1), lines(i + 2), resultText))
        Next
        Return docData
    End Function

    Private Sub Approve(ByVal docData As Document_Data)
        Dim newDate As Date
        ' The date check supplies the approval date that AddReduce_ApproveDocumentData needs.
        Assert.True(objInv.Document_CheckValidDateForApproveDocument(docData, newDate, resultText))
        Assert.True(objInv.AddReduce_ApproveDocumentData(docData, newDate, 1, resultText), resultText)
    End Sub

    <Fact>
    Public Sub DeletingLines_NumbersTheRestFromOneInOrder()
        Dim docData As Document_Data = SavedDocument(63, Today, 1, 1, 1, 2, 2, 1, 3, 3, 3)
        Assert.True(objInv.DeleteDocDetail({1, 3}, docData, resultText))
        Assert.True(objInv.AddDocDetailForTransferRequest(docData, 3, 4, 4, resultText))
        ' Reloading from the database proves the numbering is stored, and not just held in
        ' docData.
        Assert.True(objInv.LoadDocumentDetail(docData.DocumentID, 2, False, 0, 0, docData, resultText))
        Assert.Equal({"1 M002", "2 M003"}, From l In docData.DocDetailList Select l.DocDetailID & " " & l.MaterialCode)
    End Sub

    <Fact>
    Public Sub Stock_CountsApprovedDocumentsInSmallUnits_AndNotCancelledOnes()
        Dim start As Decimal = Db.Stock(2, 1)
        ' A saved document does not change stock. Approval adds 2 of unit 2 plus 3 of unit 1,
        ' which is 2×25+3 = 53.
        Dim adding As Document_Data = SavedDocument(63, Today, 1, 2, 2, 1, 3, 1)
        Assert.Equal(start, Db.Stock(2, 1))
        Approve(adding)
        Assert.Equal(start + 53, Db.Stock(2, 1))
        ' Reducing 1 of unit 2 takes 25 off: 53−25 = 28.
        Approve(SavedDocument(64, Today, 1, 1, 2))
        Assert.Equal(start + 28, Db.Stock(2, 1))
        ' Cancelling the approved adding document takes its 53 back out: 28−53 = −25.
        Assert.True(objInv.CancelDocument(adding, resultText))
        Assert.Equal(start - 25, Db.Stock(2, 1))
    End Sub

    <Fact>
    Public Sub StockCheck_OfReducingDocument_ListsTheShortMaterials()
        ' Approving this first makes sure inventory 2 holds some of material 3.
        Approve(SavedDocument(63, Today, 3, 1, 4, 2, 1, 1))
        Dim stock As Decimal = Db.Stock(2, 3)
        Dim listShort As New List(Of MaterialTransferAndCurrentAmount_Data)
        ' Asking for the whole units of stock passes. For example, with a stock of 7.5, asking for
        ' 7 passes. Asking for 1 plus 7 gives 8, which fails and lists "3 8.0000 7.5000", the two
        ' material 3 lines summed.
        Assert.True(objInv.CheckMaterialInStockEnoughForTransferDocument(SavedDocument(64, Today, 3, CInt(Math.Floor(stock)), 3), listShort))
        Assert.False(objInv.CheckMaterialInStockEnoughForTransferDocument(SavedDocument(64, Today, 3, 1, 3, 3, CInt(Math.Floor(stock)), 3, 2, 1, 1), listShort))
        Assert.Equal({"3 " & (Math.Floor(stock) + 1).ToString("0.0000") & " " & stock.ToString("0.0000")},
                     From m In listShort Select m.MaterialID & " " & m.TransferAmount.ToString("0.0000") & " " & m.CurrentAmount.ToString("0.0000"))
    End Sub

    <Fact>
    Public Sub Approve_OnlySavedDocumentsDatedTodayOrBefore()
        Dim newDate As Date
        ' A document dated tomorrow cannot be approved. One dated three days ago can, and it is
        ' approved on its own date.
        Assert.False(objInv.Document_CheckValidDateForApproveDocument(SavedDocument(63, Today.AddDays(1)), newDate, resultText))
        Dim docData As Document_Data = SavedDocument(63, Today.AddDays(-3))
        Assert.True(objInv.Document_CheckValidDateForApproveDocument(docData, newDate, resultText))
        Assert.Equal(Today.AddDays(-3), newDate)
        Assert.True(objInv.AddReduce_ApproveDocumentData(docData, newDate, 1, resultText))
        ' Approving the same document a second time fails.
        Assert.False(objInv.AddReduce_ApproveDocumentData(docData, newDate, 1, resultText))
    End Sub

    <Fact>
    Public Sub DateLists_StartWithNoDate_ThenTheYearsAroundNow()
        Dim years As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Year(1, 2, 1)
        ' The value -1 (no date) comes first, followed by the years from two before now to one
        ' after.
        Assert.Equal({-1, Now.Year - 2, Now.Year - 1, Now.Year, Now.Year + 1}, From y In years Select y.Value)
        ' Language 2 gives Thai month names, and the month list also begins with -1.
        Assert.Equal({"-1 ไม่ระบุ", "1 มกราคม"}, From m In ClsWebInventory.Shops.DropDownListDate.Month(2).Take(2) Select m.Value & " " & m.Text)
        Assert.Equal({-1, 1}, From d In ClsWebInventory.Shops.DropDownListDate.Day(1).Take(2) Select d.Value)
    End Sub

    <Fact>
    Public Sub ListLangInfo_ChoosesPageTypeItemAndLanguage()
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "Resources", "Language02.xml")
        ' Reads Language02.xml from two folders above the test output directory. An item of -1
        ' returns every item of the type.
        Dim texts = Function(pageID As Integer, typeID As Integer, itemID As Integer, langID As Integer) From l In pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(pageID, typeID, itemID, langID, file) Select l.Lang
        Assert.Equal({"Code", "Material Name", "Amount", "Unit"}, texts(10004, 3, -1, 1))
        Assert.Equal({"สถานะ"}, texts(10004, 2, 1, 2))
        ' Page 10005 has no entries of type 3 in language 1, so the result is empty.
        Assert.Empty(texts(10005, 3, -1, 1))
    End Sub
End Class
