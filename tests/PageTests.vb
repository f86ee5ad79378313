Imports System.Text.RegularExpressions

'One test a job of the page, driven over HTTP as a user drives it.
Public Class PageTests
    Private Const PageUrl As String = Browser.PageUrl

    Private Shared Function DocumentValue(ByVal column As String, ByVal b As Browser) As Object
        Return Db.Value("SELECT " & column & " FROM document WHERE DocumentID = @p0 AND ShopID = @p1", b.QueryValue("DocumentID"), b.QueryValue("DocumentShopID"))
    End Function

    <Fact>
    Public Sub OpenPage_ShowsCaptionsAndButtonsInEnglishAndThai_AndCreateWithoutWorkingDocument()
        CloseWorkingDocuments()
        Dim b As Browser = New Browser().Open(PageUrl)
        Assert.Equal({"Create Document", "Search Document", "Status", "Document No.", "Inventory", "Code", "Unit"},
                     {b.Text("btnCreateDocument"), b.Text("btnSeachDocument"), b.Text("lb1"), b.Text("lb2"), b.Text("lb3"), b.Text("lh1"), b.Text("lh4")})
        Assert.Matches("id=""btnCreateDocument""[^>]*style=""display:;""", b.Html)
        Assert.Matches("id=""btnSeachDocument""[^>]*style=""display:;""", b.Html)
        Assert.Matches("id=""btnSave""[^>]*display:none", b.Html)
        b.Open(PageUrl.Replace("LangID=1", "LangID=2"))
        Assert.Equal({"สร้างเอกสาร", "สถานะ", "ประเภทเอกสาร"}, {b.Text("btnCreateDocument"), b.Text("lb1"), b.Text("lb4")})
    End Sub

    <Fact>
    Public Sub VisitNotSignedInOrWithoutStaffParameters_GoesToLogout()
        Assert.Equal("/logout.aspx", New Browser(False).Open(PageUrl).RedirectPath)
        For Each name As String In {"LangID", "StaffID", "StaffRoleID"}
            Assert.Equal("/logout.aspx", New Browser().Open(Regex.Replace(PageUrl, name & "=\d+&?", "")).RedirectPath)
        Next
    End Sub

    <Fact>
    Public Sub SwitchingAddReduce_ChangesDocumentTypes()
        CloseWorkingDocuments()
        Dim b As Browser = New Browser().Open(PageUrl)
        Assert.Equal({"64=Reduce Stock"}, b.Options("ddlDocumentType"))
        Assert.Equal({"63=Add Stock"}, b.Post("ddlAddReduce", "ddlAddReduce", "1").Options("ddlDocumentType"))
    End Sub

    <Fact>
    Public Sub CreateMakesDraft_ThenChangingInventoryRebuildsToInventories()
        CloseWorkingDocuments()
        Dim b As Browser = New Browser().Open(PageUrl).Post("btnCreateDocument")
        Assert.StartsWith("/src/AddReduceStock_New.aspx?Action=1&DocumentID=", b.RedirectPath)
        Assert.Equal(0, CInt(DocumentValue("DocumentStatus", b)))
        Assert.Matches("^64-1-\d{5}$", DocumentValue("DocumentNumber", b).ToString)
        b.Follow()
        Assert.Equal({"0=--Select--", "2=Branch 1"}, b.Options("ddlToInv"))
        Assert.Equal({"0=--Select--", "1=Head Office"}, b.Post("ddlInv", "ddlInv", "2").Options("ddlToInv"))
    End Sub

    <Fact>
    Public Sub Action4Link_MakesDocumentAndGoesToAction2()
        Dim b As Browser = New Browser().Open(PageUrl & "&Action=4")
        Assert.StartsWith("/src/AddReduceStock_New.aspx?Action=2&DocumentID=", b.RedirectPath)
        Assert.Equal(64, CInt(DocumentValue("DocumentTypeID", b)))
    End Sub

    <Fact>
    Public Sub Save_StoresHeaderAndOpensDocument_AndEmptyNoteIsRefusedByTheForm()
        CloseWorkingDocuments()
        Dim b As Browser = New Browser().Open(PageUrl).Post("btnCreateDocument").Follow()
        Assert.Contains("RequiredFieldValidator2"" style=""visibility:hidden", b.Html)
        Assert.Contains("RequiredFieldValidator2.controltovalidate = ""txtNote""", b.Html)
        Assert.Matches("id=""btnSave""[^>]*WebForm_DoPostback\(&quot;btnSave&quot;,&quot;&quot;,null,false,true,false,true,&quot;Save&quot;\)", b.Html)
        b.Post("btnSave", "txtNote", "for the kitchen", "RdoDues_DdlDay", "5", "RdoDues_DdlMonth", "1", "RdoDues_DdlYear", CStr(Now.Year + 1))
        Assert.StartsWith("/src/AddReduceStock_New.aspx?Action=2&", b.RedirectPath)
        Assert.Equal({"1", "for the kitchen", New Date(Now.Year + 1, 1, 5).ToString},
                     {DocumentValue("DocumentStatus", b).ToString, DocumentValue("DocumentNote", b).ToString, DocumentValue("DueDate", b).ToString})
    End Sub
End Class
