Imports MySql.Data.MySqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Drawing
Imports System.Configuration

Imports POSMySQL.POSControl
Imports ClsWebInventory

Partial Public Class Inventory_AddReduceStock_New
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared database helper; it opens the connection in Page_Load, and the same instance runs
    ''' every query and update this page makes.
    ''' </summary>
    Dim objDB As New CDBUtil
    ''' <summary>
    ''' Replaced in Page_Load by the open connection from objDB.EstablishConnection. Page_Unload
    ''' closes it, so every handler runs between those two events.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' Page-wide state for the current document: header, status and detail lines. LoadNewDocument,
    ''' CheckDocument and the CreateNewDocument overloads fill it. ShowReport, DisableButton and the
    ''' button handlers then read it, so a handler must load it before it renders.
    ''' </summary>
    Dim docData As POSInventoryPOROModule.Document_Data
    Dim xUtilsFunc As New UtilityFunction
    Dim formatObject As New FormatClass

    ''' <summary>
    ''' Decimal zero, formatted into the amount box when a material code matches nothing.
    ''' </summary>
    Dim Zero As Decimal = 0

    ''' <summary>
    ''' Inventory document module built in Page_Load for the current staff, inventory and language.
    ''' Every document call on this page goes through this instance.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Dim docTypeProperty As POSInventoryPOROModule.DocumentTypeProperty_Data
    ''' <summary>
    ''' Starts as the invariant culture and is replaced by en-US in Page_Load. Both use '.' as the
    ''' decimal point, so "###0.00" amounts and the hidden stock value parse back the same way.
    ''' </summary>
    Dim InvC As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Inventory ID taken from the InvenID query value. ShopInfo selects it in ddlInv, and
    ''' CreateNewDocument falls back to it when ddlInv holds -1.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0

    ''' <summary>
    ''' Language ID from the LangID query value. The value 2 picks the Thai literals in this class
    ''' and any other value the English ones. The dropdown builders also pass it on for localised
    ''' text.
    ''' </summary>
    Dim langID As Integer = 2

    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2

    ''' <summary>
    ''' Year range for the date dropdowns, passed to Shops.DropDownListDate.Year. Page_Init reads it
    ''' from AppSettings and uses 5 when a setting is missing or not numeric.
    ''' </summary>
    Dim startYearInCombo As Integer
    Dim endYearInCombo As Integer

    ''' <summary>
    ''' Buffer for the label list loaded per section in SetLanguage. Each call overwrites it, so
    ''' items are read by fixed position straight after each load.
    ''' </summary>
    Dim ListLangData As New List(Of pRoMiSeLanguage.Language_Data)
    ''' <summary>
    ''' Query string tail carrying language, staff, role, document type, request type, inventory,
    ''' headHQOrBranch and the add/reduce choice. It is appended to every redirect and pop-up URL so
    ''' the next request can rebuild the same context.
    ''' </summary>
    Dim pms_url As String = ""

    ''' <summary>
    ''' Confirmation texts loaded by SetLanguage. DisableButton wraps the first four into JavaScript
    ''' confirm() prompts, and btnAppove_ServerClick alerts msgCheckMaterial when a document has no
    ''' lines.
    ''' </summary>
    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim msgCheckMaterial As String = ""

    ''' <summary>
    ''' Set on every load from ddlDocumentType's selected value. It is used for the inventory lists,
    ''' the working-document search, and CreateNewDocument's second overload.
    ''' </summary>
    Dim DocumentTypeID As Integer
    Dim RequestDocumentTypeID As Integer = 17
    ''' <summary>
    ''' 0 when InvenID is 1, otherwise 1. It is only passed along in pms_url.
    ''' </summary>
    Dim headHQOrBranch As Integer = 0
    ''' <summary>
    ''' Initialised to True and not reassigned in this class, so btnSearchMaterial_ServerClick
    ''' always opens the search window.
    ''' </summary>
    Dim checkConHQ As Boolean = True
    Dim IPServer As String = ""
    Dim DBName As String = ""
    ''' <summary>
    ''' Filled from Shops.GetPropertyValue on every authenticated load.
    ''' </summary>
    Dim ReceiveSetting As New PropertyValue_Data
    ''' <summary>
    ''' Numeric values used as the ddlAddReduce item values. ShowReport maps a document type's
    ''' MovementInStock of 1 to Add and any other value to Reduce.
    ''' </summary>
    Enum AddReduceStockType
        Add = 1
        Reduce = 2
    End Enum

    ''' <summary>
    ''' Tells ShowReport, UnitName and SetMaterialInControl which control the user has just left,
    ''' and so where to put focus next. Initail means a fresh render with no follow-up focus.
    ''' </summary>
    Enum FocusControl
        Initail = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6
    End Enum

    ''' <summary>
    ''' Runs before Page_Load, so the year range is ready when Page_Load builds the year dropdowns.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        If IsNumeric(ConfigurationManager.AppSettings("StartYearInCombo")) Then
            startYearInCombo = CInt(ConfigurationManager.AppSettings("StartYearInCombo"))
        Else
            startYearInCombo = 5
        End If

        If IsNumeric(ConfigurationManager.AppSettings("EndYearInCombo")) Then
            endYearInCombo = CInt(ConfigurationManager.AppSettings("EndYearInCombo"))
        Else
            endYearInCombo = 5
        End If

    End Sub

    ''' <summary>
    ''' Handles every request. It validates the identity values in the query string, builds the
    ''' inventory module and the dropdowns, then picks a path from the Action value. Action 1 shows
    ''' a just-created document, 2 opens a document, 3 edits one detail line (with ModeEdit), and 4
    ''' creates a document and redirects. With no Action it shows the staff's working document.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim resultText As String
        Dim listShopData As New List(Of Shop_Data)

        Dim foundDocument As Boolean = False
        If User.Identity.IsAuthenticated Then

            ' Registers the single-click behaviour on the material save button before anything
            ' else can redirect.
            ClsWebInventory.Documents.ClickOnceButton(Me.Page, btnSaveMaterial)
            objCnn = objDB.EstablishConnection

            ' Each query value must be present and numeric, or the user is sent to logout.
            ' Response.Redirect ends the response by default, so the rest of the load does not
            ' run.
            If Request.QueryString("LangID") Is Nothing = False And IsNumeric(Request.QueryString("LangID")) = True Then
                langID = CInt(Request.QueryString("LangID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            ' StaffID must also equal the authenticated user name. Altering the staff number in
            ' the URL therefore logs the user out.
            If Request.QueryString("StaffID") Is Nothing = False And IsNumeric(Request.QueryString("StaffID")) = True And Request.QueryString("StaffID") = User.Identity.Name Then
                staffID = CInt(Request.QueryString("StaffID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffRoleID") Is Nothing = False And IsNumeric(Request.QueryString("StaffRoleID")) = True Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            resultText = ""
            listShopData = New List(Of Shop_Data)
            ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, listShopData, resultText)

            ' InvenID is converted without a numeric check, so a missing or non-numeric value
            ' throws here.
            InvId = CInt(Request.QueryString("InvenID"))

            ' The query value is a string; VB converts it to a number for this comparison with 1.
            If Request.QueryString("InvenID") = 1 Then
                headHQOrBranch = 0
            Else
                headHQOrBranch = 1
            End If

            ReceiveSetting = ClsWebInventory.Shops.GetPropertyValue(objDB, objCnn)
            docData = New POSInventoryPOROModule.Document_Data
            ' The module is rebuilt on every request, postbacks included. Its staff, inventory and
            ' language come from the values validated above.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
            ' Only the first GET fills the add/reduce and document type dropdowns. On postback
            ' their items and selection come from ViewState, so the user's choice survives.
            If Not Page.IsPostBack Then
                AddReduceStockTypeData(langID)
                SearchDocumentType(CInt(Me.ddlAddReduce.SelectedValue))

            End If

            ' Needs ddlDocumentType to hold a selection. SearchDocumentType has filled it either
            ' on this request or on an earlier one kept in ViewState.
            DocumentTypeID = CInt(Me.ddlDocumentType.SelectedValue)
            xHeader.Style.Add("display", "none")
            ' Built after DocumentTypeID and the add/reduce choice are read, so links rendered
            ' later carry the type currently selected.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")
            pms_url = pms_url & "&headHQOrBranch=" & headHQOrBranch
            pms_url = pms_url & "&ddlAddReduce=" & Me.ddlAddReduce.SelectedValue
            Call SetLanguage()
            xUtilsFunc.FormatParam(formatObject, langID, objCnn)

            InvC = New CultureInfo("en-US")
            ' Document type 63 decides here whether the template and create buttons are shown.
            InitialDocumentFormFromDocumentTypeProperty()

            If Not Page.IsPostBack Then

                ' Today's date is preselected for the document date. The due date dropdowns get
                ' -1, the value btnSave_ServerClick treats as "no due date".
                Call ShowYear(Now.Year)
                Me.RdoDocs_DdlYear.SelectedValue = Now.Year
                ' ShowDueDay also refills ddlInv (see that method). ShopInfo runs further down and
                ' refills ddlInv again, so its list is the one left on the page.
                Call ShowDueYear()
                Me.RdoDues_DdlYear.SelectedValue = -1

                Call ShowMonth(Now.Month)
                Me.RdoDocs_DdlMonth.SelectedValue = Now.Month
                Call ShowDueMonth()
                Me.RdoDues_DdlMonth.SelectedValue = -1

                Call ShowDay(Now.Day)
                Me.RdoDocs_DdlDay.SelectedValue = Now.Day
                Call ShowDueDay()
                Me.RdoDues_DdlDay.SelectedValue = -1

                ' Both branches end with InvId selected in ddlInv, because ShopInfo always selects
                ' InvId.
                If Me.InvId = 1 Then
                    Call ShopInfo(0)
                Else
                    Call ShopInfo(InvId)
                End If
                Me.ddlInv.SelectedValue = InvId
                ' The destination list is built for the document's own shop when opening a
                ' document (Action 2). Otherwise it is built for the current inventory.
                If Not Request.QueryString("Action") Is Nothing Then
                    If Request.QueryString("Action") = 2 Then
                        Call ToShopInfo(0, CInt(Request.QueryString("DocumentShopID")))
                    Else
                        Call ToShopInfo(0, InvId)
                    End If
                Else
                    Call ToShopInfo(0, InvId)
                End If


                If Not Request.QueryString("Action") Is Nothing Then

                    If IsNumeric(Request.QueryString("Action")) Then
                        If Request.QueryString("Action") = 1 Then
                            If Request.QueryString("DocumentID") > 0 Then
                                ' Action 1 follows a successful create. If loading the new
                                ' document fails, the page falls back to whatever working document
                                ' the staff has, so it still renders a consistent state.
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) = True Then
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                Else
                                    Call CheckDocument(staffID, resultText, foundDocument, docData)
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                End If

                            Else
                                Call CheckDocument(staffID, resultText, foundDocument, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If

                        ElseIf Request.QueryString("Action") = 2 Then
                            If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) = True Then

                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)

                                ' When not editing a line, focus goes to the code box so the next
                                ' material can be typed straight away.
                                If Not Request.QueryString("ModeEdit") Is Nothing Then

                                Else

                                    Me.txtCode.Focus()
                                End If
                            Else
                                msgResponse.Text = resultText
                                Call CheckDocument(staffID, resultText, foundDocument, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If
                        ElseIf Request.QueryString("Action") = 3 Then
                            ' Action 3 does work only together with ModeEdit. That pair comes from
                            ' the material-code links ShowReport renders, which pass DocDetailID
                            ' for the line being edited.
                            If Not Request.QueryString("ModeEdit") Is Nothing Then
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), 0, 0, resultText) = True Then
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                Else
                                    msgResponse.Text = resultText
                                    Call CheckDocument(staffID, resultText, foundDocument, docData)
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                End If

                            End If
                        ElseIf Request.QueryString("Action") = 4 Then
                            ' Action 4 creates a document. On success it redirects to Action 2 so
                            ' that a browser refresh reopens the document instead of creating
                            ' another.
                            If CreateNewDocument(Request.QueryString("DocumentID"), Request.QueryString("DocumentShopID"), Request.QueryString("DocumentStatus"), Request.QueryString("RefDocumentShopID"), resultText) = True Then
                                Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                            Else
                                msgResponse.Text = resultText
                                Call CheckDocument(staffID, resultText, foundDocument, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If
                        End If

                    End If

                Else
                    ' With no Action, the staff's current working document (if any) is shown
                    ' through CheckDocument.
                    Call CheckDocument(staffID, resultText, foundDocument, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If

            End If

            ' RequestDocumentTypeID is the 17 set at declaration and is not reassigned in this
            ' class, so this overrides the heading only if that value changes.
            If RequestDocumentTypeID = 1002 Then
                lt.Text = "เอกสารโอนเบเกอรี"
            End If
        Else
            Response.Redirect("../logout.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Sets up create buttons from the document-type properties of type 63. The template button is
    ''' hidden when no template exists for it. The plain create button is hidden when
    ''' NewDocumentOnlyFromTemplate is non-zero.
    ''' </summary>
    Private Sub InitialDocumentFormFromDocumentTypeProperty()
        If Not Me.objInv.HasTemplateForThisDocumentType(63) Then
            Me.btnCreateDocumentfromTemplate.Style.Add("display", "none")
        End If

        Me.docTypeProperty = Me.objInv.GetDocumentTypePropertyData(63)
        If Me.docTypeProperty.NewDocumentOnlyFromTemplate <> 0 Then
            Me.btnCreateDocument.Style.Add("display", "none")
        End If

        Dim dt As New DataTable
        Try
            ' The query result is not used beyond the row count check, and the Catch swallows any
            ' error, so page load goes on either way.
            dt = objDB.List("SELECT * FROM ProgramPropertyValue WHERE ProgramTypeID=3 AND PropertyID=18 AND  KeyID=1", objCnn)
            If dt.Rows.Count > 0 Then

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills button, label, header and message texts from Resources\Language02.xml under the
    ''' application root. Each ListLangInfo call passes screen 10004 with a section number (1
    ''' buttons, 2 labels, 3 headers, 5 messages). Items are read by position, so the XML order must
    ''' match. Any exception is swallowed, which leaves later controls with their markup text.
    ''' </summary>
    Public Sub SetLanguage()
        Try
            Dim Lang_File_Name As String
            Dim Lang_File_Path As String
            Dim mi As Integer = 0

            Lang_File_Name = "Language02.xml"
            Lang_File_Path = Request.PhysicalApplicationPath
            Lang_File_Path &= "\Resources\"
            Lang_File_Path &= Lang_File_Name

            '1]. *********** Button ***********
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 1, -1, langID, Lang_File_Path)
            btnCreateDocument.InnerText = ListLangData.Item(0).Lang
            btnSeachDocument.InnerText = ListLangData.Item(1).Lang
            btnSave.InnerText = ListLangData.Item(2).Lang
            btnAppove.InnerText = ListLangData.Item(3).Lang
            btnCancelDocment.InnerText = ListLangData.Item(4).Lang
            btnPrint.InnerText = ListLangData.Item(5).Lang
            btnSaveMaterial.InnerText = ListLangData.Item(6).Lang
            btnCancelMaterial.InnerText = ListLangData.Item(7).Lang
            btnDelete.InnerText = ListLangData.Item(8).Lang
            ' A fixed Thai caption that does not come from the language file.
            btnCreateDocumentfromTemplate.InnerText = "แสดงวัตถุดิบที่ใช้ไป"

            '2]. *********** Label ***********
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 2, -1, langID, Lang_File_Path)

            lb1.Text = ListLangData.Item(0).Lang
            lb2.Text = ListLangData.Item(1).Lang
            lb3.Text = ListLangData.Item(2).Lang
            ' Positions 3 and 5 of the label section are skipped. lb4 is set from langID just
            ' below.
            lb5.Text = ListLangData.Item(4).Lang

            lb7.Text = ListLangData.Item(6).Lang
            lb8.Text = ListLangData.Item(7).Lang
            If langID = 2 Then
                lb4.Text = "ประเภทเอกสาร"
                lt.Text = "เอกสารปรับเพิ่ม/ปรับลดสต๊อก"
                lb55.Text = "เอกสาร"
            Else
                lb4.Text = "Document Type"
                lt.Text = "AddReduceStock"
                lb55.Text = "Document"
            End If
            If langID = 2 Then
                lh99.Text = "สต๊อก"
            Else
                lh99.Text = "Stock"
            End If

            '3]. *********** Col or Header ***********
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 3, -1, langID, Lang_File_Path)
            lh1.Text = ListLangData.Item(0).Lang
            lh2.Text = ListLangData.Item(1).Lang
            lh3.Text = ListLangData.Item(2).Lang
            lh4.Text = ListLangData.Item(3).Lang

            '5]. *********** Message ***********
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 5, -1, langID, Lang_File_Path)
            msgSave = ListLangData.Item(0).Lang
            msgApprove = ListLangData.Item(1).Lang
            msgCancel = ListLangData.Item(2).Lang
            msgDelete = ListLangData.Item(3).Lang
            ' Position 4 of the message section is skipped; msgCheckMaterial comes from position
            ' 5.
            msgCheckMaterial = ListLangData.Item(5).Lang

            If langID = 2 Then
                btnHomePage.InnerText = "กลับหน้าหลัก"
            Else
                btnHomePage.InnerText = "Home Page"
            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Renders the document held in docData. It sets the status label, header dropdowns, date
    ''' dropdowns and note, then builds the detail table as HTML. The line picked for editing is
    ''' left out of the table and loaded into the edit controls instead. Lines before it go to tr1
    ''' and lines after it to tr2, so the edit row appears between them. The objDocData parameter is
    ''' not read; the method works on the docData field.
    ''' </summary>
    Public Sub ShowReport(ByVal objDocData As POSInventoryPOROModule.Document_Data, ByVal actionBy As FocusControl)

        Dim selectDocDetailId As Integer = 0
        Dim idx_focuse As Integer = 0
        Dim val As Integer = 0
        Dim strTrStyle As String = ""
        Dim focusMaterialCode As String = ""

        Dim foundFocuMaterial As Boolean = False
        Dim resultText As String = ""

        Dim editRows As List(Of POSInventoryPOROModule.ListMaterialDetail_Data)


        Dim htmlTr As System.Text.StringBuilder
        Dim htmlTr2 As System.Text.StringBuilder
        Dim htmlFooter As System.Text.StringBuilder
        Dim focusUnitID As Integer = 0

        Dim amount As Decimal = 0.0

        ' -1 is treated as "no document" and shown as a dash. Any other status is looked up in the
        ' localised status list, and the label stays unchanged if no entry matches.
        If Me.docData.DocumentStatus = -1 Then
            Me.lbDocumentStatus.Text = "-"
        Else
            Dim listStatus As List(Of ClsWebInventory.ListItem_Data) = ClsWebInventory.Documents.Status(Me.langID)
            If listStatus.Count > 0 Then
                For idx As Integer = 0 To listStatus.Count - 1
                    If listStatus.Item(idx).Value = Me.docData.DocumentStatus Then
                        Me.lbDocumentStatus.Text = listStatus.Item(idx).Text
                        Exit For
                    End If
                Next
            End If
        End If

        If Me.docData.DocumentStatus > 0 Then
            Call ShopInfo(docData.DocumentShopID)
            Call ShowYear(docData.DocumentDate.Year)
            Call ShowMonth(docData.DocumentDate.Month)
            Call ShowDay(docData.DocumentDate.Day)
            ' SelectedValue is set only when both inventory lists have items. Setting a value a
            ' filled list does not contain throws, so DocumentInventoryID must be among ddlInv's
            ' values.
            If Me.ddlInv.Items.Count > 0 And Me.ddlToInv.Items.Count > 0 Then
                Me.ddlInv.SelectedValue = Me.docData.DocumentInventoryID
            End If
        Else
            If Me.ddlInv.Items.Count > 0 And Me.ddlToInv.Items.Count > 0 Then
                Me.ddlInv.SelectedValue = Me.docData.DocumentInventoryID
            End If
        End If


        Me.lbDocumentName.Text = docData.DocumentTypeName
        Me.lbDocumentNumber.Text = docData.DocumentNumber

        ' A Date compared with Nothing tests for the default value, used here as "no date". The
        ' document date then falls back to today and the due date to -1.
        If docData.DocumentDate = Nothing Then
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = docData.DocumentDate.Day
            RdoDocs_DdlMonth.SelectedValue = docData.DocumentDate.Month
            RdoDocs_DdlYear.SelectedValue = docData.DocumentDate.Year
        End If

        Me.txtNote.Text = docData.DocumentNote
        If docData.DueDate = Nothing Then
            RdoDues_DdlDay.SelectedValue = -1
            RdoDues_DdlMonth.SelectedValue = -1
            RdoDues_DdlYear.SelectedValue = -1
        Else
            RdoDues_DdlDay.SelectedValue = docData.DueDate.Day
            RdoDues_DdlMonth.SelectedValue = docData.DueDate.Month
            RdoDues_DdlYear.SelectedValue = docData.DueDate.Year
        End If

        ' The document type's MovementInStock decides the add/reduce choice: 1 gives Add, anything
        ' else Reduce. The type list is then rebuilt for that direction. This must happen before
        ' the type is selected below, because SearchDocumentType clears ddlDocumentType.
        If docData.DocumentType <> Nothing Then

            Dim dtDocType As New DataTable
            dtDocType = objDB.List("SELECT MovementInStock FROM documenttype WHERE documenttypeid=" & Me.docData.DocumentType, objCnn)

            AddReduceStockTypeData(Me.langID)
            ' Reads the first row without checking the count, so the document type must exist in
            ' documenttype.
            If dtDocType.Rows(0)("MovementInStock") = 1 Then
                Me.ddlAddReduce.SelectedValue = AddReduceStockType.Add
            Else
                Me.ddlAddReduce.SelectedValue = AddReduceStockType.Reduce
            End If
            SearchDocumentType(CInt(Me.ddlAddReduce.SelectedValue))
        End If

        If docData.DocumentType <> Nothing Then
            Me.ddlDocumentType.SelectedValue = docData.DocumentType
        End If

        ' Action 3 (editing one line) shows the cancel-edit button and hides delete. Every other
        ' Action shows delete and hides cancel-edit.
        If Not Request.QueryString("Action") Is Nothing Then
            If Request.QueryString("Action") = 2 Then
                Me.btnSaveMaterial.Visible = True
                Me.btnDelete.Visible = True
                Me.btnCancelMaterial.Visible = False
            ElseIf Request.QueryString("Action") = 3 Then
                Me.btnSaveMaterial.Visible = True
                Me.btnDelete.Visible = False
                Me.btnCancelMaterial.Visible = True
            Else
                Me.btnSaveMaterial.Visible = True
                Me.btnDelete.Visible = True
                Me.btnCancelMaterial.Visible = False
            End If
        End If
        ' Header select-all checkbox. Each row's checkbox uses class chks_12 and name "chk", and
        ' btnDelete_ServerClick reads the posted "chk" values.
        Me.chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"

        htmlTr = New System.Text.StringBuilder
        htmlTr2 = New System.Text.StringBuilder
        htmlFooter = New System.Text.StringBuilder

        If docData.DocDetailList.Count > 0 Then
            Me.btnDelete.Disabled = False
        Else
            Me.btnDelete.Disabled = True
        End If

        If docData.DocDetailList.Count > 0 Then

            ' A line is chosen for editing only through ModeEdit with DocDetailID. When
            ' selMaterial is present on a fresh render, -1 is used so the new material from the
            ' search window goes into the editor instead. Without ModeEdit the ID stays 0.
            If Not Request.QueryString("selMaterial") Is Nothing Then

                Select Case actionBy
                    Case FocusControl.Initail
                        selectDocDetailId = -1
                    Case Else
                        If Not Request.QueryString("ModeEdit") Is Nothing Then
                            selectDocDetailId = CInt(Request.QueryString("DocDetailID"))
                        End If
                End Select
            Else
                If Not Request.QueryString("ModeEdit") Is Nothing Then
                    selectDocDetailId = CInt(Request.QueryString("DocDetailID"))
                End If
            End If

            For i As Integer = 0 To docData.DocDetailList.Count - 1
                If selectDocDetailId = docData.DocDetailList.Item(i).DocDetailID Then
                    foundFocuMaterial = True

                    focusMaterialCode = docData.DocDetailList.Item(i).MaterialCode
                    focusUnitID = docData.DocDetailList.Item(i).UnitID
                    amount = docData.DocDetailList.Item(i).Amount
                    idx_focuse = -1
                    Me.hdfIndexList.Value = i

                Else
                    If docData.DocumentStatus = 1 Then

                    End If

                    ' val alternates row1/row0 across both builders. The striping therefore keeps
                    ' going on either side of the edit row.
                    If idx_focuse > -1 Then
                        If val = 0 Then
                            htmlTr.Append("<tr class=""row1""" & strTrStyle & ">")
                            val = 1
                        Else
                            htmlTr.Append("<tr class=""row0""" & strTrStyle & ">")
                            val = 0
                        End If
                        htmlTr.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>") 'no
                        htmlTr.Append("<td style=""text-align:center;"">" & "<input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docData.DocDetailList.Item(i).DocDetailID & """></td>") '#check
                        ' The material code becomes an edit link only when the status is 1. For
                        ' any other status the lines are plain text and cannot be opened for
                        ' editing.
                        If docData.DocumentStatus = 1 Then
                            htmlTr.Append("<td style=""text-align:left;"">" & "<a href=""AddReduceStock_New.aspx?Action=3&ModeEdit=1&DocDetailID=" & docData.DocDetailList.Item(i).DocDetailID & "&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & """>" & docData.DocDetailList.Item(i).MaterialCode & "</a></td>") 'code
                        Else
                            htmlTr.Append("<td style=""text-align:left;"">" & docData.DocDetailList.Item(i).MaterialCode & "</td>") 'code
                        End If

                        htmlTr.Append(" <td style=""text-align:left;"">" & docData.DocDetailList.Item(i).MaterialName & "</td>") 'name
                        htmlTr.Append("<td>" & docData.DocDetailList.Item(i).ExtraText1 & "</td>") 'extra_text1
                        ' Amounts are written with "###0.00" in en-US, for example 12.5 becomes
                        ' "12.50". The builder uses no thousands separator.
                        htmlTr.Append("<td style=""text-align:center;"">" & docData.DocDetailList.Item(i).Amount.ToString("###0.00", InvC) & "</td>") 'amount
                        htmlTr.Append("<td style=""text-align:left;"">" & docData.DocDetailList.Item(i).UnitName & "</td>") 'unit
                        htmlTr.Append("<td></td>")
                        htmlTr.Append("</tr>")
                    Else

                        If val = 0 Then
                            htmlTr2.Append("<tr class=""row1""" & strTrStyle & ">")
                            val = 1
                        Else
                            htmlTr2.Append("<tr class=""row0""" & strTrStyle & ">")
                            val = 0
                        End If
                        htmlTr2.Append("<td style=""text-align:center;"">" & (i + 1) & "</td>") 'no
                        htmlTr2.Append("<td style=""text-align:center;"">" & "<input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docData.DocDetailList.Item(i).DocDetailID & """></td>") '#check
                        If docData.DocumentStatus = 1 Then
                            htmlTr2.Append("<td style=""text-align:left;"">" & "<a href=""AddReduceStock_New.aspx?Action=3&ModeEdit=1&DocDetailID=" & docData.DocDetailList.Item(i).DocDetailID & "&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & """>" & docData.DocDetailList.Item(i).MaterialCode & "</a></td>") 'code
                        Else
                            htmlTr2.Append("<td style=""text-align:left;"">" & docData.DocDetailList.Item(i).MaterialCode & "</td>") 'code
                        End If

                        htmlTr2.Append(" <td style=""text-align:left;"">" & docData.DocDetailList.Item(i).MaterialName & "</td>") 'name
                        htmlTr2.Append("<td>" & docData.DocDetailList.Item(i).ExtraText1 & "</td>") 'extra_text1
                        htmlTr2.Append("<td style=""text-align:center;"">" & docData.DocDetailList.Item(i).Amount.ToString("###0.00", InvC) & "</td>") 'amount
                        htmlTr2.Append("<td style=""text-align:left;"">" & docData.DocDetailList.Item(i).UnitName & "</td>") 'unit
                        htmlTr2.Append("<td></td>")
                        htmlTr2.Append("</tr>")
                    End If

                End If
            Next
        End If

        'ผู้สร้าง/แก้ไขล่าสุด
        htmlFooter.Append("<tfoot>")
        htmlFooter.Append("<tr style=""height:25px;"">")
        ' colspan 8 matches the eight cells written per detail row.
        htmlFooter.Append("<td colspan=""8"">")
        htmlFooter.Append("<div class=""pagination"">")
        ' Each audit name is shown only when its staff ID is positive. StaffInfo returns an empty
        ' string when the lookup fails.
        If docData.InsertStaffID > 0 Then
            htmlFooter.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(docData.InsertStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If docData.UpdateStaffID > 0 Then
            htmlFooter.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(docData.UpdateStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If docData.ApproveDocStaffID > 0 Then
            htmlFooter.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(docData.ApproveDocStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If docData.CancelStaffID > 0 Then
            htmlFooter.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(docData.CancelStaffID) & "</span> &nbsp;&nbsp;")
        End If
        htmlFooter.Append("</div>")
        htmlFooter.Append("</td>")
        htmlFooter.Append("</tr>")
        htmlFooter.Append("</tfoot>")

        ' The edit row is shown only for status 1, the same status that renders edit links.
        If docData.DocumentStatus <> 1 Then
            trEdit.Style.Add("display", "none")
        End If

        Me.tr1.Text = htmlTr.ToString
        Me.tr2.Text = htmlTr2.ToString
        Me.ft.Text = htmlFooter.ToString

        ' The edited line's code is searched again to get the material ID. UnitName is then given
        ' the line's DocDetailID and unit, so the unit list and stock figure refer to that line.
        If foundFocuMaterial = True Then
            editRows = SearchMaterialByCodeAndName(Me.docData, focusMaterialCode, resultText)
            If editRows.Count > 0 Then
                Me.btnSaveMaterial.Disabled = False

                Me.txtCode.Text = focusMaterialCode
                Me.txtAmount.Text = amount.ToString("###0.00", InvC)

                Me.lbMaterialName.Text = editRows(0).MaterialName
                lbMaterialName.ForeColor = Color.Black

                Call UnitName(Me.docData, FocusControl.Price, selectDocDetailId, editRows(0).MaterialID, focusUnitID, Request.QueryString("DocumentShopID"))

            End If

            Select Case actionBy
                Case FocusControl.Amount
                    Me.ddlUnit.Focus()
                Case FocusControl.Unit
                    If Not Request.QueryString("Action") Is Nothing Then
                        If Request.QueryString("Action") = 2 Then
                            Me.btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            Me.btnSaveMaterial.Focus()
                        End If
                    End If
            End Select
        Else
            ' The search window returns with selMaterial and MaterialCode. On a fresh render that
            ' code is loaded into the editor with the material's suggested amount and default unit
            ' (selUnitID -1).
            If Not Request.QueryString("selMaterial") Is Nothing And actionBy = FocusControl.Initail Then
                editRows = SearchMaterialByCodeAndName(Me.docData, Request.QueryString("MaterialCode"), resultText)

                If editRows.Count > 0 Then
                    Me.btnSaveMaterial.Disabled = False

                    Me.txtCode.Text = Request.QueryString("MaterialCode")
                    Me.lbMaterialName.Text = editRows(0).MaterialName
                    lbMaterialName.ForeColor = Color.Black
                    Me.txtAmount.Text = editRows(0).AddAmount.ToString("###0.00", InvC)

                    Call UnitName(Me.docData, FocusControl.Code, selectDocDetailId, editRows(0).MaterialID, -1, Request.QueryString("DocumentShopID"))

                    If IsNumeric(Me.txtAmount.Text) Then
                        amount = CDec(Me.txtAmount.Text)
                    End If

                Else
                    ' An unknown code disables saving, marks the name in red, and clears the unit
                    ' list to "--" through UnitName with material 0.
                    Me.btnSaveMaterial.Disabled = True

                    Me.lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Color.Red
                    Me.txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    Me.txtCode.Focus()

                    Call UnitName(Me.docData, FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))

                End If
            Else
                Select Case actionBy
                    Case FocusControl.Amount
                        Me.ddlUnit.Focus()
                    Case FocusControl.Unit
                        If Not Request.QueryString("Action") Is Nothing Then
                            If Request.QueryString("Action") = 2 Then
                                Me.btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                Me.btnSaveMaterial.Focus()

                            End If
                        End If
                End Select

            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the document-year dropdown from the configured range and selects selYear. If the
    ''' year is not in the list, the first item (index 0) is selected.
    ''' </summary>
    Public Sub ShowYear(ByVal selYear As Integer)
        Dim listYears As List(Of DropDownListDate_Data)

        Dim ListItemDropDownList As ListItem
        Dim idx As Integer = 0
        Me.RdoDocs_DdlYear.Items.Clear()
        listYears = Shops.DropDownListDate.Year(Me.langID, Me.startYearInCombo, Me.endYearInCombo)

        If listYears.Count > 0 Then
            For i As Integer = 0 To listYears.Count - 1
                ListItemDropDownList = New ListItem
                ListItemDropDownList.Text = listYears.Item(i).Text
                ListItemDropDownList.Value = listYears.Item(i).Value
                Me.RdoDocs_DdlYear.Items.Add(ListItemDropDownList)
                If selYear = listYears.Item(i).Value Then
                    idx = i
                End If
            Next
            Me.RdoDocs_DdlYear.SelectedIndex = idx
        End If

    End Sub
    ''' <summary>
    ''' Fills the due-year dropdown with the same range but selects nothing. The caller sets the
    ''' value afterwards.
    ''' </summary>
    Public Sub ShowDueYear()
        Dim listYears As List(Of DropDownListDate_Data)

        Dim ListItemDropDownList As ListItem
        Me.RdoDues_DdlYear.Items.Clear()
        listYears = Shops.DropDownListDate.Year(Me.langID, Me.startYearInCombo, Me.endYearInCombo)
        If listYears.Count > 0 Then
            For i As Integer = 0 To listYears.Count - 1
                ListItemDropDownList = New ListItem
                ListItemDropDownList.Text = listYears.Item(i).Text
                ListItemDropDownList.Value = listYears.Item(i).Value
                Me.RdoDues_DdlYear.Items.Add(ListItemDropDownList)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the document-month dropdown and selects selMonth, or the first item if it is not
    ''' listed.
    ''' </summary>
    Public Sub ShowMonth(ByVal selMonth As Integer)
        Dim listMonths As List(Of DropDownListDate_Data)

        Dim ListItemDropDownList As ListItem
        Dim idx As Integer = 0
        Me.RdoDocs_DdlMonth.Items.Clear()
        listMonths = Shops.DropDownListDate.Month(Me.langID)

        If listMonths.Count > 0 Then
            For i As Integer = 0 To listMonths.Count - 1
                ListItemDropDownList = New ListItem
                ListItemDropDownList.Text = listMonths.Item(i).Text
                ListItemDropDownList.Value = listMonths.Item(i).Value
                Me.RdoDocs_DdlMonth.Items.Add(ListItemDropDownList)
                If selMonth = listMonths.Item(i).Value Then
                    idx = i
                End If
            Next
            Me.RdoDocs_DdlMonth.SelectedIndex = idx
        End If
    End Sub
    Public Sub ShowDueMonth()
        Dim listMonths As List(Of DropDownListDate_Data)

        Dim ListItemDropDownList As ListItem

        Me.RdoDues_DdlMonth.Items.Clear()
        listMonths = Shops.DropDownListDate.Month(Me.langID)

        If listMonths.Count > 0 Then
            For i As Integer = 0 To listMonths.Count - 1
                ListItemDropDownList = New ListItem
                ListItemDropDownList.Text = listMonths.Item(i).Text
                ListItemDropDownList.Value = listMonths.Item(i).Value
                Me.RdoDues_DdlMonth.Items.Add(ListItemDropDownList)

            Next
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the document-day dropdown and selects selDay, or the first item if it is not
    ''' listed.
    ''' </summary>
    Public Sub ShowDay(ByVal selDay As Integer)
        Dim listDays As List(Of DropDownListDate_Data)

        Dim ListItemDropDownList As ListItem
        Dim idx As Integer = 0
        Me.RdoDocs_DdlDay.Items.Clear()
        listDays = Shops.DropDownListDate.Day(Me.langID)

        If listDays.Count > 0 Then
            For i As Integer = 0 To listDays.Count - 1
                ListItemDropDownList = New ListItem
                ListItemDropDownList.Text = listDays.Item(i).Text
                ListItemDropDownList.Value = listDays.Item(i).Value
                Me.RdoDocs_DdlDay.Items.Add(ListItemDropDownList)
                If selDay = listDays.Item(i).Value Then
                    idx = i
                End If
            Next
            Me.RdoDocs_DdlDay.SelectedIndex = idx
        End If
    End Sub
    ''' <summary>
    ''' Fills the due-day dropdown. It then also refills ddlInv from the inventory names for
    ''' document type 39, or from GetInventoryView when that list is empty. ShopInfo later replaces
    ''' that content when it runs.
    ''' </summary>
    Public Sub ShowDueDay()

        Dim ListItemDropDownList As ListItem
        Me.RdoDues_DdlDay.Items.Clear()
        Dim listDays As List(Of DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Day(Me.langID)
        If listDays.Count > 0 Then

            For i As Integer = 0 To listDays.Count - 1
                ListItemDropDownList = New ListItem
                ListItemDropDownList.Text = listDays.Item(i).Text
                ListItemDropDownList.Value = listDays.Item(i).Value
                Me.RdoDues_DdlDay.Items.Add(ListItemDropDownList)
            Next
        End If
        Dim listShopData As New List(Of Shop_Data)
        Dim listInvData As New List(Of POSInventoryPOROModule.ListInventory_Data)
        Dim resultText As String = ""

        objInv.ListInventoryName(Me.staffRoleID, 39, listInvData, resultText)
        If listInvData.Count > 0 Then
            Me.ddlInv.Items.Clear()

            ' The list was cleared on the line above, so this check always passes. Items are
            ' inserted at their own index, which keeps the module's order.
            If Me.ddlInv.Items.Count = 0 Then
                For idx As Integer = 0 To listInvData.Count - 1

                    Me.ddlInv.Items.Insert(idx, listInvData.Item(idx).InventoryName)
                    Me.ddlInv.Items.Item(idx).Value = listInvData.Item(idx).InventoryID
                Next
            End If
        Else
            listShopData = ClsWebInventory.Shops.GetInventoryView(objDB, objCnn, InvId, Me.staffRoleID)

            Me.ddlInv.Items.Clear()

            If Me.ddlInv.Items.Count = 0 Then
                For idx As Integer = 0 To listShopData.Count - 1

                    Me.ddlInv.Items.Insert(idx, listShopData.Item(idx).ProductLevelName)
                    Me.ddlInv.Items.Item(idx).Value = listShopData.Item(idx).ProductLevelID
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills ddlInv with the inventories the staff role may use for the current DocumentTypeID.
    ''' When the module returns none, it falls back to the product-level view. It then selects InvId
    ''' whatever selShop is, so InvId must be one of the values loaded.
    ''' </summary>
    Public Sub ShopInfo(ByVal selShop As Integer)
        Dim listShopData As New List(Of Shop_Data)
        Dim listInvData As New List(Of POSInventoryPOROModule.ListInventory_Data)
        Dim resultText As String = ""

        objInv.ListInventoryName(Me.staffRoleID, Me.DocumentTypeID, listInvData, resultText)

        If listInvData.Count > 0 Then
            Me.ddlInv.Items.Clear()

            If Me.ddlInv.Items.Count = 0 Then
                For idxPer As Integer = 0 To listInvData.Count - 1

                    Me.ddlInv.Items.Insert(idxPer, listInvData.Item(idxPer).InventoryName)
                    Me.ddlInv.Items.Item(idxPer).Value = listInvData.Item(idxPer).InventoryID
                Next

            End If
        Else
            listShopData = ClsWebInventory.Shops.GetInventoryView(objDB, objCnn, InvId, Me.staffRoleID)
            Me.ddlInv.Items.Clear()

            If Me.ddlInv.Items.Count = 0 Then
                For idxPer As Integer = 0 To listShopData.Count - 1

                    Me.ddlInv.Items.Insert(idxPer, listShopData.Item(idxPer).ProductLevelName)
                    Me.ddlInv.Items.Item(idxPer).Value = listShopData.Item(idxPer).ProductLevelID
                Next

            End If

        End If

        If Me.ddlInv.Items.Count > 0 Then
            Me.ddlInv.SelectedValue = Me.InvId
        End If
    End Sub
    ''' <summary>
    ''' Fills ddlToInv with the inventories reachable from fromInvID, or the fallback view when the
    ''' module returns none. A "--Select--" item with value 0 is then placed first, so 0 means no
    ''' destination is chosen.
    ''' </summary>
    Public Sub ToShopInfo(ByVal selShop As Integer, ByVal fromInvID As Integer)
        Dim listShopData As New List(Of Shop_Data)
        Dim listInvData As New List(Of POSInventoryPOROModule.ListInventory_Data)
        Dim resultText As String = ""

        objInv.ListInventoryViewForSelectInventory(fromInvID, Me.DocumentTypeID, listInvData, resultText)

        If listInvData.Count > 0 Then
            Me.ddlToInv.Items.Clear()
            If Me.ddlToInv.Items.Count = 0 Then
                For idxPer As Integer = 0 To listInvData.Count - 1

                    Me.ddlToInv.Items.Insert(idxPer, listInvData.Item(idxPer).InventoryName)
                    Me.ddlToInv.Items.Item(idxPer).Value = listInvData.Item(idxPer).InventoryID
                Next
            End If
        Else
            listShopData = ClsWebInventory.Shops.GetToInventoryView(objDB, objCnn, fromInvID, staffRoleID)
            Me.ddlToInv.Items.Clear()

            If Me.ddlToInv.Items.Count = 0 Then
                For idxPer As Integer = 0 To listShopData.Count - 1

                    Me.ddlToInv.Items.Insert(idxPer, listShopData.Item(idxPer).ProductLevelName)
                    Me.ddlToInv.Items.Item(idxPer).Value = listShopData.Item(idxPer).ProductLevelID
                Next
            End If
        End If

        Me.ddlToInv.Items.Insert(0, "--Select--")
        Me.ddlToInv.Items(0).Value = 0
    End Sub
    ''' <summary>
    ''' Only language IDs 1 and 2 add items, and Reduce is listed first, so it is the default
    ''' choice. Any other language leaves the list empty, and the later CInt of its SelectedValue
    ''' fails.
    ''' </summary>
    Public Sub AddReduceStockTypeData(ByVal lang_id As Integer)
        Me.ddlAddReduce.Items.Clear()
        Select Case lang_id
            Case 2
                Me.ddlAddReduce.Items.Insert(0, "ใบปรับลดสต๊อก")
                Me.ddlAddReduce.Items(0).Value = AddReduceStockType.Reduce
                Me.ddlAddReduce.Items.Insert(1, "ใบปรับเพิ่มสต๊อก")
                Me.ddlAddReduce.Items(1).Value = AddReduceStockType.Add
            Case 1
                Me.ddlAddReduce.Items.Insert(0, "Reduce Stock")
                Me.ddlAddReduce.Items(0).Value = AddReduceStockType.Reduce
                Me.ddlAddReduce.Items.Insert(1, "Add Stock")
                Me.ddlAddReduce.Items(1).Value = AddReduceStockType.Add
        End Select
    End Sub

    ''' <summary>
    ''' Loads the document types for the chosen direction from the module and replaces
    ''' ddlDocumentType's items. Page_Load reads the selected value straight afterwards, so the list
    ''' must not come back empty.
    ''' </summary>
    Public Sub SearchDocumentType(ByVal docType As AddReduceStockType)

        Dim listDocData As New List(Of POSInventoryPOROModule.AddReduceDocumentType_Data)
        Dim resultText As String = ""

        Select Case docType
            Case AddReduceStockType.Add
                Call objInv.AddReduce_ListAddDocumentType(docData, listDocData, resultText)

            Case AddReduceStockType.Reduce
                Call objInv.AddReduce_ListReduceDocumentType(docData, listDocData, resultText)
        End Select

        Me.ddlDocumentType.Items.Clear()
        If listDocData.Count > 0 Then
            For idx As Integer = 0 To listDocData.Count - 1
                Me.ddlDocumentType.Items.Insert(idx, listDocData.Item(idx).DocumentTypeName)
                Me.ddlDocumentType.Items(idx).Value = listDocData.Item(idx).DocumentTypeID
            Next
        End If

    End Sub

    ''' <summary>
    ''' Attaches confirm prompts, then sets buttons and inputs by status. -1 allows only create (if
    ''' the staff may) and search, with the header inputs locked. 0 allows save and cancel. 1 allows
    ''' editing, with approve and cancel following staff rights. 2, 3, 4 and 99 are view-only apart
    ''' from cancel and print.
    ''' </summary>
    Public Sub DisableButton(ByVal docData As POSInventoryPOROModule.Document_Data)

        ' The prompt text is placed inside single quotes in the script, so an apostrophe in a
        ' language message would end the string early.
        Me.btnSave.Attributes("onclick") = "if (! confirm('" + msgSave + "')) return false;"
        Me.btnAppove.Attributes("onclick") = "if (! confirm('" + msgApprove + "')) return false;"
        Me.btnCancelDocment.Attributes("onclick") = "if (! confirm('" + msgCancel + "')) return false;"
        Me.btnDelete.Attributes("onclick") = "if (! confirm('" + msgDelete + "')) return false;"

        Select Case docData.DocumentStatus
            Case 0
                Me.btnCreateDocument.Disabled = True
                Me.btnSeachDocument.Disabled = True
                Me.btnSave.Disabled = False
                Me.btnAppove.Disabled = True
                Me.btnCancelDocment.Disabled = False
                Me.btnPrint.Disabled = True

                Me.btnCreateDocument.Style.Add("display", "none")
                Me.btnSeachDocument.Style.Add("display", "none")
                Me.btnAppove.Style.Add("display", "none")
                Me.btnPrint.Style.Add("display", "none")
                Me.ddlAddReduce.Enabled = False
                Me.ddlDocumentType.Enabled = False
            Case -1
                If Me.objInv.StaffCanPODocument = True Then
                    Me.btnCreateDocument.Disabled = False
                Else
                    Me.btnCreateDocument.Disabled = True
                End If
                Me.btnSeachDocument.Disabled = False

                Me.btnSave.Disabled = True
                Me.btnAppove.Disabled = True
                Me.btnCancelDocment.Disabled = True
                Me.btnPrint.Disabled = True

                ' ShopInfo refills ddlInv and reselects InvId before the dropdown is locked, so a
                ' page with no document always shows the staff's own inventory.
                Call ShopInfo(Me.InvId)
                Me.ddlInv.Enabled = False
                Me.ddlToInv.Enabled = False
                Me.RdoDocs_DdlDay.Enabled = False
                Me.RdoDocs_DdlMonth.Enabled = False
                Me.RdoDocs_DdlYear.Enabled = False
                Me.RdoDues_DdlDay.Enabled = False
                Me.RdoDues_DdlMonth.Enabled = False
                Me.RdoDues_DdlYear.Enabled = False
                Me.txtNote.ReadOnly = True

                Me.btnHomePage.Style.Add("display", "none")
                Me.btnSave.Style.Add("display", "none")
                Me.btnAppove.Style.Add("display", "none")
                Me.btnCancelDocment.Style.Add("display", "none")
                Me.btnPrint.Style.Add("display", "none")
                Me.btnCreateDocument.Style.Add("display", "")
                Me.btnSeachDocument.Style.Add("display", "")
                Me.ddlAddReduce.Enabled = True
                Me.ddlDocumentType.Enabled = True
            Case 1
                Me.btnCreateDocument.Disabled = False
                Me.btnSeachDocument.Disabled = False

                Me.btnSave.Disabled = False
                If Me.objInv.StaffCanApproveDocument = True Then
                    Me.btnAppove.Disabled = False
                Else
                    Me.btnAppove.Disabled = True
                End If
                If Me.objInv.StaffCanCancelDocument = True Then
                    Me.btnCancelDocment.Disabled = False
                Else
                    Me.btnCancelDocment.Disabled = True
                End If

                Me.btnPrint.Disabled = False
                Me.btnPrint.Style.Add("display", "")
                Me.ddlInv.Enabled = False
                Me.ddlAddReduce.Enabled = False
                Me.ddlDocumentType.Enabled = False
            Case 2, 3, 4, 99

                Me.btnCreateDocument.Style.Add("display", "none")
                Me.btnCreateDocument.Disabled = False
                Me.btnSeachDocument.Disabled = False
                Me.btnSave.Disabled = True
                Me.btnAppove.Disabled = True
                Me.btnCancelDocment.Disabled = False
                Me.btnPrint.Disabled = False

                Me.btnSave.Style.Add("display", "none")
                Me.btnAppove.Style.Add("display", "none")
                If Me.objInv.StaffCanCancelDocument = True Then
                    Me.btnCancelDocment.Disabled = False
                Else
                    Me.btnCancelDocment.Disabled = True
                End If
                Me.ddlAddReduce.Enabled = False
                Me.ddlDocumentType.Enabled = False
                Me.ddlInv.Enabled = False


        End Select


    End Sub

    ''' <summary>
    ''' Fills the unit dropdown for a material and shows its stock in the chosen unit. Stock is the
    ''' quantity returned for the current month, from the 1st to today, at the document's shop. A
    ''' unit is chosen by selUnitID when it is above -1, otherwise by the unit marked IsDefault. If
    ''' no unit matches, the hidden unit ID stays 0 and no stock text is shown.
    ''' </summary>
    Public Sub UnitName(ByVal docData As POSInventoryPOROModule.Document_Data, ByVal actionby As FocusControl, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal selUnitID As Integer, ByVal ShopID As Integer)
        Dim listUnits As New List(Of POSInventoryPOROModule.MaterialUnitForDocDetail_Data)

        Dim ListItemDropDownList As ListItem
        Dim selUnitLargeID As Integer
        Me.ddlUnit.Items.Clear()

        Dim i As Integer = 0
        Dim defaultPrice As Decimal = 0.0

        Dim stockOnHand As Decimal
        Dim stockOnHand_new As Decimal

        Dim strStockOnHand As String

        Dim filterExpression As String
        Dim rowFilter() As DataRow
        Dim dtStock As New DataTable

        Dim startDate As New DateTime(Now.Year, Now.Month, 1)
        Dim endDate As New DateTime(Now.Year, Now.Month, Now.Day)
        Try
            ' A failure building the stock table is swallowed, and dtStock keeps its empty initial
            ' table.
            dtStock = ClsWebInventory.Documents.CreateDummyCurrentStockByMaterial(objDB, objCnn, startDate, endDate, docData.DocumentShopID, materialID)
        Catch ex As Exception
        End Try


        filterExpression = ""
        stockOnHand_new = 0
        stockOnHand = 0
        strStockOnHand = ""
        filterExpression = "productid=" & materialID
        rowFilter = dtStock.Select(filterExpression)
        ' GetUpperBound(0) is -1 for an empty result, so stock stays 0 when the material has no
        ' row.
        If rowFilter.GetUpperBound(0) >= 0 Then
            stockOnHand = rowFilter(0)("qty")
        End If

        listUnits = Me.objInv.GetMaterialUnitNameForAddUpdateDocDetail(docData, editDocDetailID, materialID, False, ShopID)

        If listUnits.Count > 0 Then
            For i = 0 To listUnits.Count - 1
                ListItemDropDownList = New ListItem
                ListItemDropDownList.Text = listUnits.Item(i).UnitLargeName
                ListItemDropDownList.Value = listUnits.Item(i).UnitLargeID
                ddlUnit.Items.Add(ListItemDropDownList)

                If selUnitID > -1 Then
                    If listUnits.Item(i).UnitLargeID = selUnitID Then
                        selUnitLargeID = listUnits.Item(i).UnitLargeID
                        defaultPrice = listUnits.Item(i).DefaultPrice
                        ' The base quantity is converted to the chosen unit. Example: 24 on hand
                        ' with UnitLargeRatio 1 and UnitSmallRatio 12 gives 2.00 in the large
                        ' unit. A UnitSmallRatio of 0 would make the Decimal division throw.
                        stockOnHand_new = (stockOnHand * listUnits.Item(i).UnitLargeRatio) / listUnits.Item(i).UnitSmallRatio

                        strStockOnHand = "<span style=""color:blue;"">" & stockOnHand_new.ToString("###0.00", InvC) & " " & listUnits.Item(i).UnitLargeName & "</span>"
                        ' btnSaveMaterial_ServerClick compares the entered amount against this
                        ' hidden value when stock is reduced, so it must use the same unit as the
                        ' amount.
                        Me.hdfStockOnHand.Value = stockOnHand_new.ToString("###0.00", InvC)
                    End If

                Else
                    If listUnits.Item(i).IsDefault = True Then
                        selUnitLargeID = listUnits.Item(i).UnitLargeID
                        defaultPrice = listUnits.Item(i).DefaultPrice

                        stockOnHand_new = (stockOnHand * listUnits.Item(i).UnitLargeRatio) / listUnits.Item(i).UnitSmallRatio

                        strStockOnHand = "<span style=""color:blue;"">" & stockOnHand_new.ToString("###0.00", InvC) & " " & listUnits.Item(i).UnitLargeName & "</span>"
                        Me.hdfStockOnHand.Value = stockOnHand_new.ToString("###0.00", InvC)
                    End If
                End If


            Next
        Else
            ' With no units, a single "--" item with value -1 is added. Anything that later
            ' converts the selection gets -1.
            ddlUnit.Items.Insert(0, "--")
            ddlUnit.Items(0).Value = -1

        End If
        If selUnitLargeID > 0 Then
            Me.ddlUnit.SelectedValue = selUnitLargeID
        End If

        Me.lbMaterialStock.Text = strStockOnHand


        ' The hidden fields carry the material, unit and edited line across the postback to
        ' btnSaveMaterial_ServerClick.
        Me.hdfMaterialID.Value = materialID
        Me.hdfMaterialUnitID.Value = selUnitLargeID
        Me.hdfDocDetailID.Value = editDocDetailID

    End Sub

    ''' <summary>
    ''' Runs when the code box changes. It reloads the document, then either re-renders the line
    ''' being edited or looks up the typed code and fills the name, amount and unit controls. When
    ''' loading fails it falls back to the staff's working document.
    ''' </summary>
    Public Sub InitailMaterialInControl(ByVal actionBy As FocusControl)
        Dim firstAmount As Decimal = 0.0

        Dim resultText As String = ""

        Dim listMaterial As New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)

        Dim checkOpendDocument As Boolean = False

        If Not LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) = True Then
            msgResponse.Text = resultText
            Call CheckDocument(staffID, resultText, checkOpendDocument, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)

        Else
            Call DisableButton(docData)
            If Not Request.QueryString("ModeEdit") Is Nothing And actionBy = FocusControl.Initail Then
                Call ShowReport(docData, FocusControl.Initail)
            Else
                listMaterial = SearchMaterialByCodeAndName(docData, txtCode.Text, resultText)

                If listMaterial.Count > 0 Then
                    Me.btnSaveMaterial.Disabled = False

                    Me.lbMaterialName.Text = listMaterial(0).MaterialName
                    lbMaterialName.ForeColor = Color.Black

                    Me.txtAmount.Text = listMaterial(0).AddAmount.ToString("###0.00", InvC)
                    Dim selUnitID As Integer = -1
                    Try

                        ' The unit suggested for the material wins. Otherwise the current unit
                        ' selection is kept; the Try keeps -1 (default unit) if that selection
                        ' cannot be converted.
                        If listMaterial(0).AddUnitLargeID > 0 Then
                            selUnitID = listMaterial(0).AddUnitLargeID
                        Else
                            selUnitID = CInt(Me.ddlUnit.SelectedValue)

                        End If
                    Catch ex As Exception

                    End Try
                    Call UnitName(docData, FocusControl.Code, -1, listMaterial(0).MaterialID, selUnitID, Request.QueryString("DocumentShopID"))

                    If IsNumeric(Me.txtAmount.Text) Then
                        firstAmount = CDec(Me.txtAmount.Text)
                    End If

                Else
                    Me.btnSaveMaterial.Disabled = True

                    Me.lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Color.Red
                    Me.txtAmount.Text = Zero.ToString("###0.00", InvC)
                    Me.txtCode.Focus()

                    Call UnitName(docData, FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Like InitailMaterialInControl, but the amount typed by the user is kept and the current unit
    ''' selection is passed on. When updateRows is True the given code is searched instead of the
    ''' text box. focusControls then moves focus to the next input.
    ''' </summary>
    Public Sub SetMaterialInControl(ByVal focusControls As FocusControl, ByVal materialCode As String, ByVal updateRows As Boolean)
        Dim firstAmount As Decimal = 0.0

        Dim resultText As String = ""
        Dim listMaterial As New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)
        Dim searchCode As String = ""
        Dim foundDocument As Boolean = False
        If updateRows = False Then
            searchCode = Me.txtCode.Text
        Else
            searchCode = materialCode
        End If
        ' Converted before the document is loaded, so the amount box must hold a number when this
        ' method is called.
        firstAmount = CDec(Me.txtAmount.Text)

        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) = True Then
            Call DisableButton(docData)

            If Not Request.QueryString("ModeEdit") Is Nothing Then

                Call ShowReport(docData, focusControls)

            Else

                listMaterial = SearchMaterialByCodeAndName(docData, searchCode, resultText)

                If listMaterial.Count > 0 Then
                    Me.btnSaveMaterial.Disabled = False
                    Me.lbMaterialName.Text = listMaterial(0).MaterialName
                    lbMaterialName.ForeColor = Color.Black
                    Me.txtAmount.Text = firstAmount.ToString("###0.00", InvC)

                    Call UnitName(docData, focusControls, -1, listMaterial(0).MaterialID, CInt(Me.ddlUnit.SelectedValue), Request.QueryString("DocumentShopID"))

                    If IsNumeric(Me.txtAmount.Text) Then
                        firstAmount = CDec(Me.txtAmount.Text)
                    End If

                Else
                    Me.btnSaveMaterial.Disabled = True

                    Me.lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Color.Red
                    Me.txtAmount.Text = Zero.ToString("###0.00", InvC)
                    Call UnitName(docData, focusControls, -1, 0, CInt(Me.ddlUnit.SelectedValue), Request.QueryString("DocumentShopID"))
                End If

                Select Case focusControls
                    Case FocusControl.Amount
                        Me.ddlUnit.Focus()
                    Case FocusControl.Unit
                        Me.btnSaveMaterial.Focus()
                End Select

            End If
        Else
            msgResponse.Text = resultText
            Call CheckDocument(staffID, resultText, foundDocument, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)
        End If
    End Sub

    ''' <summary>
    ''' Adds one line through the module's transfer/request detail routine, then writes extra_text1
    ''' into that line's ExtraText1. The update targets the DocDetailID equal to the line count read
    ''' after the add. Example: with four lines before, it updates DocDetailID 5 of this document
    ''' and shop.
    ''' </summary>
    Public Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal extra_text1 As String, ByRef resultText As String) As Boolean
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) = True Then

            If objInv.AddDocDetailForTransferRequest(docData, materialId, Amount, UnitId, resultText) = False Then
                Return False
            Else
                objDB.sqlExecute("update docdetail set ExtraText1='" & MySqlHelper.EscapeString(extra_text1) & "' where DocDetailID=" & docData.DocDetailList.Count & " and documentid=" & docData.DocumentID & " and shopid=" & docData.DocumentShopID, objCnn)

                Return True
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Updates the line at list position indexList, then writes its ExtraText1 to DocDetailID
    ''' indexList + 1. Example: position 2 updates DocDetailID 3. The page's hdfIndexList is the
    ''' position ShowReport stored for the edited line.
    ''' </summary>
    Public Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal extra_text1 As String, ByRef resultText As String) As Boolean

        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) = True Then

            If objInv.UpdateDocDetailForTransferRequest(docData, indexList, materialId, Amount, UnitId, resultText) = False Then
                Return False
            Else

                objDB.sqlExecute("update docdetail set ExtraText1='" & MySqlHelper.EscapeString(extra_text1) & "' where DocDetailID=" & indexList + 1 & " and documentid=" & docData.DocumentID & " and shopid=" & docData.DocumentShopID, objCnn)
                Return True

            End If

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reloads the document so the delete works on current data, then passes every selected
    ''' DocDetailID to the module in one call.
    ''' </summary>
    Public Function DeleteMaterialInDocDetail(ByVal docDetailId() As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) = True Then


            If objInv.DeleteDocDetail(docDetailId, docData, resultText) = True Then
                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the materials the module finds for the code, in the document's context. The list is
    ''' empty when nothing matches, and callers use the first entry.
    ''' </summary>
    Public Function SearchMaterialByCodeAndName(ByVal docData As POSInventoryPOROModule.Document_Data, ByVal searchCode As String, ByRef resultText As String) As List(Of POSInventoryPOROModule.ListMaterialDetail_Data)
        Dim listMaterial As New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)

        objInv.Material_GetMaterialByCode(searchCode, docData, listMaterial, resultText)

        Return listMaterial

    End Function

    ''' <summary>
    ''' Returns first and last name joined by two spaces, or an empty string when the lookup fails.
    ''' </summary>
    Public Function StaffInfo(ByVal staffId As Integer) As String
        Dim strResult As String = ""
        Dim staffData As Staff_Data = Nothing
        Dim staffFullName As String = ""

        If ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, staffId, staffData, strResult) = True Then
            staffFullName = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            staffFullName = ""
        End If

        Return staffFullName
    End Function

    ''' <summary>
    ''' Creates a document of the type selected in ddlDocumentType for the chosen inventory. A
    ''' ddlInv value of -1 falls back to InvId. The hidden ID fields are written on both outcomes,
    ''' so later handlers see whatever the module left in docData.
    ''' </summary>
    Public Function CreateNewDocument(ByRef resultText As String, ByVal documentdate As Date) As Boolean

        Dim inv_id As Integer

        If Me.ddlInv.SelectedValue = -1 Then
            inv_id = InvId
        Else
            inv_id = CInt(Me.ddlInv.SelectedValue)
        End If

        If objInv.AddReduce_NewDocument(CInt(Me.ddlDocumentType.SelectedValue), inv_id, Me.docData, resultText) = True Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same as the other overload, except the type comes from the DocumentTypeID field, which
    ''' Page_Load set from ddlDocumentType.
    ''' </summary>
    Public Function CreateNewDocument(ByVal documentId As Integer, ByVal documentShopId As Integer, ByVal documentStatusId As Integer, ByVal refDocumentShopID As Integer, ByRef resultText As String) As Boolean
        Dim inv_id As Integer

        If Me.ddlInv.SelectedValue = -1 Then
            inv_id = InvId
        Else
            inv_id = CInt(Me.ddlInv.SelectedValue)
        End If

        If objInv.AddReduce_NewDocument(DocumentTypeID, inv_id, Me.docData, resultText) = True Then
            Me.hdfDocumentID.Value = Me.docData.DocumentID
            Me.hdfDocumentShopID.Value = Me.docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = Me.docData.DocumentID
            Me.hdfDocumentShopID.Value = Me.docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes the header values into the database through the module, then copies the resulting IDs
    ''' into the hidden fields whatever the outcome.
    ''' </summary>
    Public Function SaveDocument(ByVal inventoryID As Integer, ByVal toInventoryID As Integer, ByVal DocumentDate As Date, ByVal note As String, ByVal invoiceNo As String, ByVal DueDate As Date, ByRef resultText As String) As Boolean
        If objInv.SaveTransferOrRequestDocumentDataIntoDB(Me.docData, inventoryID, toInventoryID, DocumentDate, note, DueDate, invoiceNo, resultText) = True Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    Public Function CancelDocment(ByRef docData As POSInventoryPOROModule.Document_Data, ByRef resultText As String) As Boolean

        If objInv.CancelDocument(docData, staffID, resultText) = True Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Approval goes ahead only after the date check. The date from the check is passed to the
    ''' module as the approval date, together with the current staff ID.
    ''' </summary>
    Public Function ApproveDocument(ByRef docData As POSInventoryPOROModule.Document_Data, ByRef resultText As String) As Boolean
        'วันที่ปัจจุบัน
        Dim newDocumentDate As Date
        If CheckApproveDateDocument(docData, newDocumentDate, resultText) = True Then
            If objInv.AddReduce_ApproveDocumentData(docData, newDocumentDate, staffID, resultText) = True Then
                Me.hdfDocumentID.Value = docData.DocumentID
                Me.hdfDocumentShopID.Value = docData.DocumentShopID
                Return True
            Else
                Me.hdfDocumentID.Value = docData.DocumentID
                Me.hdfDocumentShopID.Value = docData.DocumentShopID
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Asks the module whether the document can be approved and for the date to use. When it
    ''' cannot, the output date is reset to the document's own date and False is returned.
    ''' </summary>
    Public Function CheckApproveDateDocument(ByRef docData As POSInventoryPOROModule.Document_Data, ByRef newDocumentDate As Date, ByRef resultText As String) As Boolean
        'วันที่ปัจจุบัน
        If objInv.Document_CheckValidDateForApproveDocument(docData, newDocumentDate, resultText) = False Then
            newDocumentDate = docData.DocumentDate
            Return False
        Else
            If docData.DocumentDate = newDocumentDate Then
                newDocumentDate = docData.DocumentDate
            End If
            Return True
        End If
    End Function

    Public Function CheckMaterialInSockForTransfer(ByVal docData As POSInventoryPOROModule.Document_Data, ByRef dtMaterialInStock As List(Of POSInventoryPOROModule.MaterialTransferAndCurrentAmount_Data)) As Boolean

        If objInv.CheckMaterialInStockEnoughForTransferDocument(docData, dtMaterialInStock) = True Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Finds the staff's working document of the current type. A found document with status 0 is
    ''' cancelled at once and rendered. The hidden IDs are updated in every case, so later links
    ''' point at whatever docData now holds.
    ''' </summary>
    Public Function CheckDocument(ByVal StaffID As Integer, ByRef resultText As String, ByRef foundDocument As Boolean, ByRef docData As POSInventoryPOROModule.Document_Data) As Boolean

        If objInv.SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, foundDocument, docData, resultText) = True Then
            If docData.DocumentStatus = 0 Then
                objInv.CancelDocument(docData, resultText)
                Call ShowReport(docData, FocusControl.Initail)
            End If
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If

    End Function

    ''' <summary>
    ''' Loads header and lines into docData through the module, with the old-document IDs passed as
    ''' given. It copies the IDs to the hidden fields on both outcomes, and each action handler
    ''' calls it before changing anything.
    ''' </summary>
    Public Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        If objInv.LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, Me.docData, resultText) = True Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function
    ''' <summary>
    ''' Closes the connection opened in Page_Load, after the page has rendered or redirected.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    Protected Sub btnCreateDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateDocument.ServerClick
        Dim resultText As String = ""
        ' Built from the three dropdowns. A day that does not exist in the chosen month, such as
        ' 31 in a 30-day month, makes the DateTime constructor throw.
        Dim documentDate As Date = New DateTime(Me.RdoDocs_DdlYear.SelectedValue, Me.RdoDocs_DdlMonth.SelectedValue, Me.RdoDocs_DdlDay.SelectedValue)
        Dim foundDocument As Boolean

        ' On success it redirects to Action 1 with the new IDs, so Page_Load loads and shows the
        ' document. On failure the page stays and shows the module's message.
        If CreateNewDocument(resultText, documentDate) = True Then
            Response.Redirect("AddReduceStock_New.aspx?Action=1&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
        Else
            msgResponse.Text = resultText
            Call CheckDocument(staffID, resultText, foundDocument, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)

        End If

    End Sub

    Protected Sub btnSave_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.ServerClick
        Dim resultText As String = ""
        Dim documentDate As Date = New DateTime(Me.RdoDocs_DdlYear.SelectedValue, Me.RdoDocs_DdlMonth.SelectedValue, Me.RdoDocs_DdlDay.SelectedValue)
        Dim contactDate As Date
        Dim documentId As Integer = 0
        Dim documentShopID As Integer = 0
        Dim foundDocument As Boolean

        ' Before an Action 2 redirect the document IDs only live in the hidden fields. Afterwards
        ' they are taken from the URL. VB's Or evaluates both comparisons.
        If Request.QueryString("Action") Is Nothing = True Or Request.QueryString("Action") = 1 Then
            documentId = CInt(Me.hdfDocumentID.Value)
            documentShopID = CInt(Me.hdfDocumentShopID.Value)
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                documentId = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                documentShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If
        If LoadNewDocument(documentShopID, documentId, 0, 0, resultText) = True Then
            ' The due date is set only when all three due dropdowns are above -1. Otherwise
            ' contactDate keeps the default Date value. Example: day 15, month 6 and a chosen year
            ' build that date.
            If Me.RdoDues_DdlDay.SelectedValue > -1 And Me.RdoDues_DdlMonth.SelectedValue > -1 And Me.RdoDues_DdlYear.SelectedValue > -1 Then

                contactDate = New DateTime(Me.RdoDues_DdlYear.SelectedValue, Me.RdoDues_DdlMonth.SelectedValue, Me.RdoDues_DdlDay.SelectedValue)
            End If

            ' Apostrophes and equals signs are removed from the note before saving, and an empty
            ' invoice number is passed.
            If SaveDocument(CInt(Me.ddlInv.SelectedValue), CInt(Me.ddlToInv.SelectedValue), documentDate, Me.txtNote.Text.Replace("'", "").Replace("=", ""), "", contactDate, resultText) = False Then
                msgResponse.Text = resultText
                Call CheckDocument(staffID, resultText, foundDocument, docData)
                Call DisableButton(docData)
                Call ShowReport(docData, FocusControl.Initail)
            Else
                Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the document IDs from the same source as btnSave_ServerClick, reloads the document,
    ''' and cancels it as the current staff. On success it redirects to Action 2 so the new status
    ''' is shown.
    ''' </summary>
    Protected Sub btnCancelDocment_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelDocment.ServerClick
        Dim resultText As String = ""
        Dim documentId As Integer = 0
        Dim documentShopID As Integer = 0

        If Request.QueryString("Action") Is Nothing = True Or Request.QueryString("Action") = 1 Then
            documentId = CInt(Me.hdfDocumentID.Value)
            documentShopID = CInt(Me.hdfDocumentShopID.Value)
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                documentId = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                documentShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        Dim foundDocument As Boolean
        If LoadNewDocument(documentShopID, documentId, 0, 0, resultText) = True Then
            If CancelDocment(docData, resultText) = False Then
                msgResponse.Text = resultText
                Call CheckDocument(staffID, resultText, foundDocument, docData)
                Call DisableButton(docData)
                Call ShowReport(docData, FocusControl.Initail)

            Else
                Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
            End If
        End If
    End Sub

    Protected Sub btnSeachDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeachDocument.ServerClick
        Dim windowsOpener As String = ""
        ' The search window gets RequestFormID and pms_url so it can send the user back to this
        ' page with the same context.
        windowsOpener = "window.open('SearchDocument.aspx?RequestFormID=AddReduceStock_New&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Me.Page.ClientScript.RegisterStartupScript(Me.GetType, "KEY", windowsOpener, True)

    End Sub

    Protected Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.TextChanged
        Call InitailMaterialInControl(FocusControl.Code)
    End Sub

    Protected Sub btnSaveMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveMaterial.ServerClick
        Dim amount As Decimal
        Dim resultText As String
        Dim foundDocument As Boolean

        Try
            resultText = ""
            amount = 0.0

            If IsNumeric(Me.txtAmount.Text) Then
                amount = CDec(Me.txtAmount.Text)
            End If


            ' Reduce documents are checked against stock unless AllowTranferWhenNoMaterialInStock
            ' is non-zero. Example: 12 entered with 10.00 on hand shows an alert, and nothing is
            ' saved. With no property row the check is applied.
            If Me.ddlAddReduce.SelectedValue = AddReduceStockType.Reduce Then
                Dim getIsMinus As New DataTable
                Dim chkIsMinus As Integer = 0

                getIsMinus = objDB.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", objCnn)
                If getIsMinus.Rows.Count > 0 Then
                    chkIsMinus = getIsMinus.Rows(0)("AllowTranferWhenNoMaterialInStock")
                Else
                    chkIsMinus = 0
                End If

                If chkIsMinus = 0 Then
                    ' hdfStockOnHand was written by UnitName for the unit shown. The string is
                    ' converted to Decimal for the comparison, and a conversion failure is caught
                    ' below and shown.
                    If amount > hdfStockOnHand.Value Then
                        Me.Page.ClientScript.RegisterStartupScript(Me.GetType, "StockAlert", "alert('! สต๊อกสินค้าไม่เพียงพอต่อการปรับสต๊อก กรุณาตรวจสอบสต๊อกสินค้าอีกครั้ง');", True)
                        Exit Sub
                    End If
                End If
            End If

            ' Action 2 adds a new line and Action 3 updates the edited one. Both store the stock
            ' label's HTML as the line's extra text, and ShowReport prints it in that column. Any
            ' other Action saves nothing.
            If Request.QueryString("Action") = 2 Then
                If AddMaterialInDocDetial(CInt(Me.hdfMaterialID.Value), amount, CInt(Me.ddlUnit.SelectedValue), Me.lbMaterialStock.Text, resultText) = True Then
                    Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    Call CheckDocument(staffID, resultText, foundDocument, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If
            ElseIf Request.QueryString("Action") = 3 Then
                If UpdateMaterialInDocDetial(CInt(Me.hdfIndexList.Value), CInt(Me.hdfMaterialID.Value), amount, CInt(Me.ddlUnit.SelectedValue), Me.lbMaterialStock.Text, resultText) = True Then
                    Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    Call CheckDocument(staffID, resultText, foundDocument, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If
            End If

        Catch ex As Exception
            msgResponse.Text = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Leaves line editing by redirecting to Action 2 without ModeEdit.
    ''' </summary>
    Protected Sub btnCancelMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelMaterial.ServerClick
        Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
    End Sub

    ''' <summary>
    ''' Approves after reloading the document. A document with no lines is refused with an alert.
    ''' For reduce documents, missing stock opens the shortage window, and approval goes ahead only
    ''' when AllowTranferWhenNoMaterialInStock is non-zero. Add documents are approved directly.
    ''' </summary>
    Protected Sub btnAppove_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAppove.ServerClick
        Dim resultText As String = ""
        Dim documentId As Integer = 0
        Dim documentShopID As Integer = 0
        Dim ListMaterialInStock As List(Of POSInventoryPOROModule.MaterialTransferAndCurrentAmount_Data)

        If Request.QueryString("Action") Is Nothing = True Or Request.QueryString("Action") = 1 Then
            documentId = CInt(Me.hdfDocumentID.Value)
            documentShopID = CInt(Me.hdfDocumentShopID.Value)
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                documentId = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                documentShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        ListMaterialInStock = New List(Of POSInventoryPOROModule.MaterialTransferAndCurrentAmount_Data)

        Dim foundDocument As Boolean
        If LoadNewDocument(documentShopID, documentId, 0, 0, resultText) = True Then
            If docData.DocDetailList.Count > 0 Then
                If Me.ddlAddReduce.SelectedValue = AddReduceStockType.Reduce Then

                    If CheckMaterialInSockForTransfer(docData, ListMaterialInStock) = True Then
                        If ApproveDocument(docData, resultText) = False Then
                            msgResponse.Text = resultText
                            Call CheckDocument(staffID, resultText, foundDocument, docData)
                            Call DisableButton(docData)
                            Call ShowReport(docData, FocusControl.Initail)
                        Else
                            Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                        End If
                    Else
                        Dim dtProperty As New DataTable
                        Dim checkProperty As Integer = 0
                        dtProperty = objDB.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", objCnn)
                        If dtProperty.Rows.Count > 0 Then
                            checkProperty = dtProperty.Rows(0)("AllowTranferWhenNoMaterialInStock")
                        Else
                            checkProperty = 0
                        End If

                        Dim windowsOpener As String = ""

                        windowsOpener = "window.open('MaterialInSockForTransfer.aspx?Action=1&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=800,height=600')"
                        ' The shortage window is registered before approval. When approval then
                        ' redirects, the response ends and the script is not delivered.
                        Me.Page.ClientScript.RegisterStartupScript(Me.GetType, "KEY", windowsOpener, True)

                        If checkProperty <> 0 Then
                            If ApproveDocument(docData, resultText) = False Then
                                msgResponse.Text = resultText
                                Call CheckDocument(staffID, resultText, foundDocument, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            Else
                                Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                            End If
                        End If

                    End If
                Else

                    If ApproveDocument(docData, resultText) = False Then
                        msgResponse.Text = resultText
                        Call CheckDocument(staffID, resultText, foundDocument, docData)
                        Call DisableButton(docData)
                        Call ShowReport(docData, FocusControl.Initail)
                    Else
                        Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                    End If
                End If
            Else
                ' Apostrophes are removed so the message cannot end the alert's quoted string.
                ClientScript.RegisterStartupScript(Me.GetType, "myalert", "alert('" & msgCheckMaterial.Replace("'", "") & "');", True)
            End If
        End If
    End Sub

    Protected Sub btnDelete_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.ServerClick

        Dim resultText As String = ""
        Dim strcheck As String = ""
        Dim docDetailIds() As Integer
        Dim ArrData As String
        Dim arrString() As String
        ' Checked row boxes share the name "chk", so the posted value is their DocDetailIDs joined
        ' by commas, for example "3,5". When none is checked, Request.Form returns Nothing, which
        ' VB's <> "" treats as equal to "", so the array stays empty.
        strcheck = Request.Form("chk")
        ArrData = ""
        If strcheck <> "" Then
            ArrData = strcheck
            If ArrData.IndexOf(",") >= 0 Then
                arrString = ArrData.Split(","c)
                ' ReDim to -1 gives a zero-length array. Each pass grows it by one and stores the
                ' next ID, so "3,5" becomes {3, 5}.
                ReDim docDetailIds(-1)
                For i As Integer = 0 To arrString.Length - 1
                    ReDim Preserve docDetailIds(docDetailIds.Length)
                    docDetailIds(docDetailIds.Length - 1) = CInt(arrString(i))
                Next
            Else
                ReDim docDetailIds(-1)
                ReDim Preserve docDetailIds(docDetailIds.Length)
                docDetailIds(docDetailIds.Length - 1) = CInt(ArrData)
            End If
        Else
            ReDim docDetailIds(-1)
        End If

        Dim foundDocument As Boolean
        ' Nothing happens when no line is selected. Delete runs only under Action 2 or 3, the
        ' actions that render the delete button.
        If docDetailIds.Count > 0 Then

            If Request.QueryString("Action") = 2 Then
                If DeleteMaterialInDocDetail(docDetailIds, resultText) = True Then
                    Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    Call CheckDocument(staffID, resultText, foundDocument, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If

            ElseIf Request.QueryString("Action") = 3 Then

                If DeleteMaterialInDocDetail(docDetailIds, resultText) = True Then
                    Response.Redirect("AddReduceStock_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    Call CheckDocument(staffID, resultText, foundDocument, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If

            End If
        End If
    End Sub

    Protected Sub ddlInv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlInv.SelectedIndexChanged
        ' Changing the source inventory rebuilds the destination list for it, which resets the
        ' destination to "--Select--".
        Call ToShopInfo(0, CInt(Me.ddlInv.SelectedValue))
    End Sub

    Protected Sub btnSearchRequestDocument_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchRequestDocument.ServerClick
        Dim windowsOpener As String = ""
        windowsOpener = "window.open('SearchDocumentPrefinish.aspx?Action=4&RequestFormID=AddReduceStock_New&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & "&selInvID=" & Me.ddlInv.SelectedValue & "&selToInvID=" & Me.ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Me.Page.ClientScript.RegisterStartupScript(Me.GetType, "KEY", windowsOpener, True)
    End Sub

    Protected Sub btnPrint_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.ServerClick

        Dim windowsOpener As String = ""
        ' The report window gets the document IDs and the current source inventory.
        windowsOpener = "window.open('Report/CRReportTransferDocument.aspx?viewRPT=1&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & "&selInvID=" & Me.ddlInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"

        Me.Page.ClientScript.RegisterStartupScript(Me.GetType, "KEY", windowsOpener, True)
    End Sub

    Protected Sub btnSearchMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchMaterial.ServerClick
        If checkConHQ = True Then
            Dim windowsOpener As String = ""
            windowsOpener = "window.open('SearchMaterials.aspx?Action=" & Request.QueryString("Action") & "&RequestFormID=AddReduceStock_New&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Me.Page.ClientScript.RegisterStartupScript(Me.GetType, "KEY", windowsOpener, True)
        End If
    End Sub

    Protected Sub btnCreateDocumentfromTemplate_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateDocumentfromTemplate.ServerClick
        Dim windowsOpener As String = ""
        ' The summary window always receives selInvID=1, whatever inventory is selected.
        windowsOpener = "window.open('SummaryAddReduceStock_New.aspx?Load=4&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & "&selInvID=1" & "','_blank','location=1,status=1,scrollbars=1,width=800,height=600')"
        Me.Page.ClientScript.RegisterStartupScript(Me.GetType, "KEY", windowsOpener, True)

    End Sub

    ''' <summary>
    ''' Reloads the types for the new direction and takes the first one as DocumentTypeID. pms_url
    ''' was already built in Page_Load with the type selected before this event ran.
    ''' </summary>
    Protected Sub ddlAddReduce_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlAddReduce.SelectedIndexChanged

        SearchDocumentType(CInt(Me.ddlAddReduce.SelectedValue))
        Me.DocumentTypeID = CInt(Me.ddlDocumentType.SelectedValue)
    End Sub

    Protected Sub btnHomePage_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHomePage.ServerClick
        ' Reopens this page with the caller's identity and inventory values but no Action, so
        ' Page_Load shows the staff's working document.
        Response.Redirect("AddReduceStock_New.aspx?ID=15056&Order=20&GroupID=25" & "&LangID=" & Request.QueryString("LangID") & "&StaffID=" & Request.QueryString("StaffID") & "&StaffRoleID=" & Request.QueryString("StaffRoleID") & "&InvenID=" & Request.QueryString("InvenID"))
    End Sub

End Class
