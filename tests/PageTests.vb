Imports System.Text.RegularExpressions
Imports System.Web

'One test a job of the page, driven over HTTP as a user drives it.
Public Class PageTests
    ''' <summary>
    ''' Tests derive URL variants by replacing or removing query pairs in this URL, such as LangID=1
    ''' or StaffID=1, so each pair must appear in it exactly once.
    ''' </summary>
    Private Const PageUrl As String = Browser.PageUrl

    Private Shared Function DocumentValue(ByVal column As String, ByVal b As Browser) As Object
        Return Db.Value("SELECT " & column & " FROM document WHERE DocumentID = @p0 AND ShopID = @p1", b.QueryValue("DocumentID"), b.QueryValue("DocumentShopID"))
    End Function

    <Fact>
    Public Sub OpenPage_ShowsCaptionsAndButtonsInEnglishAndThai_AndCreateWithoutWorkingDocument()
        ' With no draft or saved document left, the plain page offers Create, which is the state
        ' this test checks.
        CloseWorkingDocuments()
        Dim b As Browser = New Browser().Open(PageUrl)
        Assert.Equal({"Create Document", "Search Document", "Status", "Document No.", "Inventory", "Code", "Unit"},
                     {b.Text("btnCreateDocument"), b.Text("btnSeachDocument"), b.Text("lb1"), b.Text("lb2"), b.Text("lb3"), b.Text("lh1"), b.Text("lh4")})
        ' A visible button is rendered with an empty display style and a hidden one with
        ' display:none. Text reads only inner text, so visibility is checked on the raw HTML.
        Assert.Matches("id=""btnCreateDocument""[^>]*style=""display:;""", b.Html)
        Assert.Matches("id=""btnSeachDocument""[^>]*style=""display:;""", b.Html)
        Assert.Matches("id=""btnSave""[^>]*display:none", b.Html)
        ' Loads the same page again with language 2. The Thai captions are compared as they are
        ' rendered.
        b.Open(PageUrl.Replace("LangID=1", "LangID=2"))
        Assert.Equal({"สร้างเอกสาร", "สถานะ", "ประเภทเอกสาร"}, {b.Text("btnCreateDocument"), b.Text("lb1"), b.Text("lb4")})
    End Sub

    <Fact>
    Public Sub VisitNotSignedInOrWithoutStaffParametersOrAsAnotherStaff_GoesToLogout()
        ' A browser built with False never posts the sign-in form, so it has no session cookie.
        Assert.Equal("/logout.aspx", New Browser(False).Open(PageUrl).RedirectPath)
        ' This browser is signed in as staff 1 while the URL names staff 2.
        Assert.Equal("/logout.aspx", New Browser().Open(PageUrl.Replace("StaffID=1", "StaffID=2")).RedirectPath)
        For Each name As String In {"LangID", "StaffID", "StaffRoleID"}
            ' Drops one pair together with its trailing ampersand. For example, removing StaffID
            ' turns LangID=1&StaffID=1&StaffRoleID=1 into LangID=1&StaffRoleID=1.
            Assert.Equal("/logout.aspx", New Browser().Open(Regex.Replace(PageUrl, name & "=\d+&?", "")).RedirectPath)
        Next
    End Sub

    <Fact>
    Public Sub SwitchingAddReduce_ChangesDocumentTypes()
        CloseWorkingDocuments()
        Dim b As Browser = New Browser().Open(PageUrl)
        ' The list shows only type 64 until ddlAddReduce posts back with value 1. After that it
        ' shows only type 63.
        Assert.Equal({"64=Reduce Stock"}, b.Options("ddlDocumentType"))
        Assert.Equal({"63=Add Stock"}, b.Post("ddlAddReduce", "ddlAddReduce", "1").Options("ddlDocumentType"))
    End Sub

    <Fact>
    Public Sub CreateMakesDraft_ThenChangingInventoryRebuildsToInventories()
        CloseWorkingDocuments()
        ' Browser does not follow redirects by itself, so the Location of the new document can be
        ' read before calling Follow.
        Dim b As Browser = New Browser().Open(PageUrl).Post("btnCreateDocument")
        Assert.StartsWith("/src/AddReduceStock_New.aspx?Action=1&DocumentID=", b.RedirectPath)
        Assert.Equal(0, CInt(DocumentValue("DocumentStatus", b)))
        ' The number begins with the document type, which is 64 here because Reduce is the
        ' default, and ends in five digits.
        Assert.Matches("^64-1-\d{5}$", DocumentValue("DocumentNumber", b).ToString)
        b.Follow()
        ' The destination list leaves out the inventory chosen in ddlInv. With inventory 1 it
        ' offers only 2, and after choosing 2 it offers only 1.
        Assert.Equal({"0=--Select--", "2=Branch 1"}, b.Options("ddlToInv"))
        Assert.Equal({"0=--Select--", "1=Head Office"}, b.Post("ddlInv", "ddlInv", "2").Options("ddlToInv"))
    End Sub

    <Fact>
    Public Sub Action4Link_MakesDocumentAndGoesToAction2()
        ' This test does not close working documents first. The Action=4 link itself creates a
        ' type 64 document and skips Action=1.
        Dim b As Browser = New Browser().Open(PageUrl & "&Action=4")
        Assert.StartsWith("/src/AddReduceStock_New.aspx?Action=2&DocumentID=", b.RedirectPath)
        Assert.Equal(64, CInt(DocumentValue("DocumentTypeID", b)))
    End Sub

    <Fact>
    Public Sub Save_StoresHeaderAndOpensDocument_AndEmptyNoteIsRefusedByTheForm()
        CloseWorkingDocuments()
        Dim b As Browser = New Browser().Open(PageUrl).Post("btnCreateDocument").Follow()
        ' The note validator starts hidden and is bound to txtNote.
        Assert.Contains("RequiredFieldValidator2"" style=""visibility:hidden", b.Html)
        Assert.Contains("RequiredFieldValidator2.controltovalidate = ""txtNote""", b.Html)
        ' No script runs here, so the test checks instead that Save validates the "Save" group on
        ' the client before posting back.
        Assert.Matches("id=""btnSave""[^>]*WebForm_DoPostback\(&quot;btnSave&quot;,&quot;&quot;,null,false,true,false,true,&quot;Save&quot;\)", b.Html)
        ' The due date is posted as three lists. Choosing next year keeps the date ahead of today.
        b.Post("btnSave", "txtNote", "for the kitchen", "RdoDues_DdlDay", "5", "RdoDues_DdlMonth", "1", "RdoDues_DdlYear", CStr(Now.Year + 1))
        Assert.StartsWith("/src/AddReduceStock_New.aspx?Action=2&", b.RedirectPath)
        ' Saving moves the status from 0 to 1. Both sides of the date comparison use Date.ToString
        ' in the same culture.
        Assert.Equal({"1", "for the kitchen", New Date(Now.Year + 1, 1, 5).ToString},
                     {DocumentValue("DocumentStatus", b).ToString, DocumentValue("DocumentNote", b).ToString, DocumentValue("DueDate", b).ToString})
    End Sub

    ''' <summary>
    ''' Gives one line as code|unit|amount|ExtraText1, joined by CONCAT_WS. It gives Nothing when no
    ''' line has that DocDetailID, which tests use to prove a line is gone.
    ''' </summary>
    Private Shared Function Line(ByVal b As Browser, ByVal docDetailID As Integer) As String
        Return CStr(Db.Value("SELECT CONCAT_WS('|', m.MaterialCode, dd.UnitLargeID, dd.ProductAmount, dd.ExtraText1) FROM docdetail dd INNER JOIN material m ON m.MaterialID = dd.ProductID" &
                             " WHERE dd.DocumentID = @p0 AND dd.ShopID = @p1 AND dd.DocDetailID = @p2", b.QueryValue("DocumentID"), b.QueryValue("DocumentShopID"), docDetailID))
    End Function

    <Fact>
    Public Sub TypingMaterialCode_ShowsNameStockAndUnits_UnknownCodeShowsNoData()
        ' Posting txtCode as its own target is the post the page receives when the user types a
        ' code into the field.
        Dim b As Browser = Browser.SavedDocument(True).Post("txtCode", "txtCode", "M002")
        Assert.Equal("Sugar", b.Text("lbMaterialName"))
        ' The expected on-hand figure for inventory 1 and material 2 comes from Db.Stock,
        ' formatted with two decimals and followed by the small unit.
        Assert.Contains(Db.Stock(1, 2).ToString("0.00") & " Kilogram</span>", b.Html)
        Assert.Equal({"1=Kilogram", "2=Bag 25 kg"}, b.Options("ddlUnit"))
        Assert.Equal("No Data", b.Post("txtCode", "txtCode", "X999").Text("lbMaterialName"))
    End Sub

    <Fact>
    Public Sub SaveLine_AddsIt_AndOnReducingDocumentAmountAboveStockAlertsAndAddsNothing()
        Dim b As Browser = Browser.SavedDocument(True)
        ' The script's sent flag lets only the first click post back.
        Assert.Matches("id=""btnSaveMaterial""[^>]*onclick=""if \(this.sent\) return false; this.sent = true;__doPostBack", b.Html)
        b.AddLine("M001", "2", "2")
        Assert.StartsWith("/src/AddReduceStock_New.aspx?Action=2&", b.RedirectPath)
        ' The amount is stored with four decimals. ExtraText1 keeps the stock span that was shown
        ' when the line was added.
        Assert.Matches("^M001\|2\|2\.0000\|<span style=""color:blue;"">[\d.]+ Kilogram</span>$", Line(b, 1))
        ' Asking for one more than inventory 1 holds of material 3 on a reducing document makes
        ' the page answer itself, with no redirect.
        b = Browser.SavedDocument(False).AddLine("M003", CStr(Db.Stock(1, 3) + 1), "3")
        Assert.Null(b.Location)
        Assert.Contains("alert('! ", b.Html)
        Assert.Null(Line(b, 1))
    End Sub

    <Fact>
    Public Sub LineOpenedForEdit_IsChangedBySave_AndCancelGoesBackToAction2()
        Dim b As Browser = Browser.SavedDocument(True).AddLine("M001", "2", "1").Follow()
        ' The edit link is taken from the rendered grid and HTML-decoded, because the ampersands
        ' in the href arrive as &amp;. The link is relative to src/.
        Dim editLink As String = HttpUtility.HtmlDecode(Regex.Match(b.Html, "href=""(AddReduceStock_New.aspx\?Action=3&ModeEdit=1&DocDetailID=1[^""]*)""").Groups(1).Value)
        b.Open("src/" & editLink)
        ' The attribute order of the rendered input is not fixed, so both orders are accepted.
        Assert.Matches("id=""txtAmount""[^>]*value=""2.00""|value=""2.00""[^>]*id=""txtAmount""", b.Html)
        b.Post("btnSaveMaterial", "txtAmount", "5", "ddlUnit", "2")
        Assert.StartsWith("M001|2|5.0000|", Line(b, 1))
        ' Reopening the edit link and pressing Cancel leads back to the Action=2 view.
        Assert.Contains("Action=2&", b.Open("src/" & editLink).Post("btnCancelMaterial").RedirectPath)
    End Sub

    <Fact>
    Public Sub Delete_RemovesCheckedLines()
        ' Adds two lines, so their IDs are 1 and 2.
        Dim b As Browser = Browser.SavedDocument(True).AddLine("M001", "1", "1").Follow().AddLine("M002", "3", "1").Follow()
        b.Post("btnDelete", "chk", "1").Follow()
        ' After the delete the remaining M002 line is numbered 1. It is not left as 2.
        Assert.StartsWith("M002|1|3.0000|", Line(b, 1))
        Assert.Null(Line(b, 2))
    End Sub

    <Fact>
    Public Sub Approve_WithoutLinesAlerts_AddingDocumentGrowsStock()
        Dim b As Browser = Browser.SavedDocument(True)
        ' Approving a document with no lines gives an alert and nothing else.
        Assert.Contains("alert('Please add materials", b.Post("btnAppove").Html)
        Dim before As Decimal = Db.Stock(1, 1)
        ' Four of unit 2 should add 100 Kilogram, since the rule tests show one unit 2 of material
        ' 1 counts as 25 small units.
        b.AddLine("M001", "4", "2").Follow().Post("btnAppove")
        Assert.Equal(2, CInt(DocumentValue("DocumentStatus", b)))
        ' The stock is read back by typing the code on a fresh reducing document, which shows the
        ' current amount for inventory 1.
        b = Browser.SavedDocument(False).Post("txtCode", "txtCode", "M001")
        Assert.Contains((before + 100).ToString("0.00") & " Kilogram</span>", b.Html)
    End Sub

    <Fact>
    Public Sub Approve_ReducingDocumentShortOfStock_OpensShortageWindow_ApprovedOnlyWherePropertyAllows()
        Try
            ' Shortage is allowed while the line is added, because otherwise AddLine would alert
            ' and add nothing. It is then refused, so that approval meets the shortage.
            Db.Value("UPDATE property SET AllowTranferWhenNoMaterialInStock = 1")
            Dim b As Browser = Browser.SavedDocument(False).AddLine("M003", CStr(Db.Stock(1, 3) + 2), "3").Follow()
            Db.Value("UPDATE property SET AllowTranferWhenNoMaterialInStock = 0")
            ' While shortage is refused, Approve opens the shortage window and leaves the document
            ' saved (status 1).
            Assert.Contains("window.open('MaterialInSockForTransfer.aspx?Action=1&DocumentID=" & b.QueryValue("DocumentID"), b.Post("btnAppove").Html)
            Assert.Equal(1, CInt(DocumentValue("DocumentStatus", b)))
            Db.Value("UPDATE property SET AllowTranferWhenNoMaterialInStock = 1")
            ' Reloading gives a fresh form to post Approve from, now that shortage is allowed.
            b.Open(b.Url).Post("btnAppove")
            Assert.Equal(2, CInt(DocumentValue("DocumentStatus", b)))
        Finally
            ' The property table is shared by every later test, so the default of 0 is restored
            ' even when an assertion fails.
            Db.Value("UPDATE property SET AllowTranferWhenNoMaterialInStock = 0")
        End Try
    End Sub

    <Fact>
    Public Sub Cancel_CancelsTheDocument()
        Dim b As Browser = Browser.SavedDocument(False).Post("btnCancelDocment")
        ' Status 99 marks a cancelled document. CancelStaffID records the signed-in staff 1.
        Assert.Equal({99, 1}, {CInt(DocumentValue("DocumentStatus", b)), CInt(DocumentValue("CancelStaffID", b))})
    End Sub

    <Fact>
    Public Sub DocumentOpenedByLink_ShowsLinesStatusAndStaffNames()
        ' After Follow the URL is the Action=2 link with the document IDs, which is opened again
        ' in a fresh signed-in browser.
        Dim link As String = Browser.SavedDocument(True).AddLine("M002", "3", "1").Follow().Url
        Dim b As Browser = New Browser().Open(link)
        Assert.Contains("<td style=""text-align:left;"">Sugar</td>", b.Html)
        Assert.Equal("Working", b.Text("lbDocumentStatus"))
        ' The creator is shown as staff 1's first and last names, joined by two spaces.
        Assert.Contains("Created by: </span><span>Somchai  Jaidee</span>", b.Html)
    End Sub

    <Fact>
    Public Sub VisitWithoutAction_CancelsStaffsLeftoverDraft()
        CloseWorkingDocuments()
        Dim b As Browser = New Browser().Open(PageUrl).Post("btnCreateDocument")
        Assert.Equal(0, CInt(DocumentValue("DocumentStatus", b)))
        ' The same staff opening the plain page again, with no Action, cancels that staff's draft.
        ' Call is needed because a statement cannot start with New.
        Call New Browser().Open(PageUrl)
        Assert.Equal(99, CInt(DocumentValue("DocumentStatus", b)))
    End Sub

    <Fact>
    Public Sub WindowButtons_OpenTheirPagesWithDocumentIds_AndReturnedMaterialFillsLine()
        Dim b As Browser = Browser.SavedDocument(False)
        ' Each window URL must carry both document IDs in this form.
        Dim ids As String = "DocumentID=" & b.QueryValue("DocumentID") & "&DocumentShopID=" & b.QueryValue("DocumentShopID")
        For Each button As String() In {({"btnSeachDocument", "SearchDocument.aspx?RequestFormID=AddReduceStock_New&"}),
                                         ({"btnSearchRequestDocument", "SearchDocumentPrefinish.aspx?Action=4&RequestFormID=AddReduceStock_New&"}),
                                         ({"btnSearchMaterial", "SearchMaterials.aspx?Action=2&RequestFormID=AddReduceStock_New&"}),
                                         ({"btnPrint", "Report/CRReportTransferDocument.aspx?viewRPT=1&"}),
                                         ({"btnCreateDocumentfromTemplate", "SummaryAddReduceStock_New.aspx?Load=4&"})}
            ' Every button is posted from its own fresh browser on the same URL. This way each
            ' post uses the untouched page, and not the previous button's response.
            Assert.Contains("window.open('" & button(1) & ids, New Browser().Open(b.Url).Post(button(0)).Html)
        Next
        ' selMaterial=1 with MaterialCode brings in the material the way the search window returns
        ' it, and fills the line fields.
        b.Open(b.Url & "&selMaterial=1&MaterialCode=M002")
        Assert.Equal("Sugar", b.Text("lbMaterialName"))
        Assert.Matches("value=""M002""[^>]*id=""txtCode""|id=""txtCode""[^>]*value=""M002""", b.Html)
    End Sub

    <Fact>
    Public Sub HomeButton_RedirectsWithStaffParameters()
        ' Home redirects to a fixed page address and keeps the staff, role, language and inventory
        ' parameters.
        Assert.Equal("/src/AddReduceStock_New.aspx?ID=15056&Order=20&GroupID=25&LangID=1&StaffID=1&StaffRoleID=1&InvenID=1",
                     New Browser().Open(PageUrl).Post("btnHomePage").RedirectPath)
    End Sub
End Class
