Imports MySql.Data.MySqlClient
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports POSMySQL.POSControl

Namespace ClsWebInventory

    ''' <summary>
    ''' Value/text pair for a selection list, as built by Documents.Status.
    ''' </summary>
    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String
    End Class

    ''' <summary>
    ''' Entry of a date drop-down; Value -1 stands for no date chosen.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Value As Integer
        Public Text As String
    End Class

    ''' <summary>
    ''' One productlevel row; the inventory module uses these rows as its list of inventories.
    ''' </summary>
    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String
        Public StaffLastName As String
    End Class

    Public Class PropertyValue_Data
        ''' <summary>
        ''' Left at 0 when the property table has no row.
        ''' </summary>
        Public AllowTranferWhenNoMaterialInStock As Integer
    End Class

    Public Class Documents

        ''' <summary>
        ''' Sets the button's client onclick so that a second click on the same rendered page
        ''' returns false instead of posting again; any onclick set earlier is replaced.
        ''' </summary>
        Public Shared Sub ClickOnceButton(ByVal page As Page, ByVal button As HtmlButton)
            button.Attributes("onclick") = "if (this.sent) return false; this.sent = true;"
        End Sub

        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            ' These are the DocumentStatus codes the inventory module writes: 0 on creation, 1 on
            ' save, 2 on approval, 99 on cancel. langID 2 swaps in the other names, and any other
            ' langID keeps English.
            Dim values() As Integer = {0, 1, 2, 99}
            Dim names() As String = {"New", "Working", "Approved", "Cancelled"}
            If langID = 2 Then
                names = New String() {"เอกสารใหม่", "กำลังดำเนินการ", "อนุมัติแล้ว", "ยกเลิก"}
            End If
            Dim listStatus As New List(Of ListItem_Data)
            For i As Integer = 0 To values.Length - 1
                listStatus.Add(New ListItem_Data With {.Value = values(i), .Text = names(i)})
            Next
            Return listStatus
        End Function

        'stock on hand at endDate in the material's small unit: the lines of the approved documents of that inventory
        Public Shared Function CreateDummyCurrentStockByMaterial(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal shopID As Integer, ByVal materialID As Integer) As DataTable
            ' Lines whose type has MovementInStock = 1 add and all others subtract, so an approved
            ' receipt of 10 and an approved issue of 3 give qty 7. A material with no approved
            ' lines gives no row at all. shopID is matched against the document's InventoryID.
            Return objDB.List("SELECT dd.ProductID AS productid, SUM(IF(t.MovementInStock = 1, dd.UnitSmallAmount, -dd.UnitSmallAmount)) AS qty" &
                              " FROM docdetail dd INNER JOIN document d ON d.DocumentID = dd.DocumentID AND d.ShopID = dd.ShopID" &
                              " INNER JOIN documenttype t ON t.DocumentTypeID = d.DocumentTypeID" &
                              " WHERE d.DocumentStatus = 2 AND d.InventoryID = @p0 AND dd.ProductID = @p1 AND d.DocumentDate <= @p2 GROUP BY dd.ProductID",
                              objCnn, shopID, materialID, endDate.Date)
        End Function

    End Class

    Public Class Shops

        Private Shared Function ListShops(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal exceptInvID As Integer) As List(Of Shop_Data)
            Dim listShopData As New List(Of Shop_Data)
            ' Callers pass 0 to get every level, since only a level whose ID equals exceptInvID is
            ' left out.
            For Each row As DataRow In objDB.List("SELECT ProductLevelID, ProductLevelName FROM productlevel WHERE ProductLevelID <> @p0 ORDER BY ProductLevelID", objCnn, exceptInvID).Rows
                listShopData.Add(New Shop_Data With {.ProductLevelID = CInt(row("ProductLevelID")), .ProductLevelName = row("ProductLevelName").ToString})
            Next
            Return listShopData
        End Function

        Public Shared Sub InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef listShopData As List(Of Shop_Data), ByRef resultText As String)
            ' The list is the same for every staffRoleID.
            listShopData = ListShops(objDB, objCnn, 0)
        End Sub

        Public Shared Function GetInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            Return ListShops(objDB, objCnn, 0)
        End Function

        Public Shared Function GetToInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal fromInvID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' The source inventory is left out, so a transfer cannot name it as its destination.
            Return ListShops(objDB, objCnn, fromInvID)
        End Function

        Public Shared Function GetPropertyValue(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection) As PropertyValue_Data
            Dim propertyData As New PropertyValue_Data
            Dim dt As DataTable = objDB.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", objCnn)
            If dt.Rows.Count > 0 Then
                ' Only the first property row is read.
                propertyData.AllowTranferWhenNoMaterialInStock = CInt(dt.Rows(0)("AllowTranferWhenNoMaterialInStock"))
            End If
            Return propertyData
        End Function

        Public Class DropDownListDate

            'every list starts with -1: no date
            Private Shared Function NewList(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                ' Each call builds a new list, so Year, Month and Day can append to it freely.
                Return New List(Of DropDownListDate_Data) From {New DropDownListDate_Data With {.Value = -1, .Text = If(langID = 2, "ไม่ระบุ", "None")}}
            End Function

            Public Shared Function Year(ByVal langID As Integer, ByVal yearsBefore As Integer, ByVal yearsAfter As Integer) As List(Of DropDownListDate_Data)
                Dim listYears As List(Of DropDownListDate_Data) = NewList(langID)
                ' The range is inclusive at both ends: yearsBefore 2 and yearsAfter 1 give four
                ' years after the none entry, and a negative span gives only that entry. For
                ' langID 2 the text is y + 543 while Value stays y.
                For y As Integer = Now.Year - yearsBefore To Now.Year + yearsAfter
                    listYears.Add(New DropDownListDate_Data With {.Value = y, .Text = CStr(If(langID = 2, y + 543, y))})
                Next
                Return listYears
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim listMonths As List(Of DropDownListDate_Data) = NewList(langID)
                ' MonthNames has 13 entries, the last one empty, so the loop reads only the first
                ' 12.
                Dim names() As String = CultureInfo.InvariantCulture.DateTimeFormat.MonthNames
                If langID = 2 Then
                    names = New String() {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}
                End If
                For m As Integer = 1 To 12
                    listMonths.Add(New DropDownListDate_Data With {.Value = m, .Text = names(m - 1)})
                Next
                Return listMonths
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim listDays As List(Of DropDownListDate_Data) = NewList(langID)
                ' Days run 1 to 31 whatever the month, so a pick such as day 31 with month 2 can
                ' still come out of these lists.
                For d As Integer = 1 To 31
                    listDays.Add(New DropDownListDate_Data With {.Value = d, .Text = CStr(d)})
                Next
                Return listDays
            End Function

        End Class

    End Class

    Public Class Staffs

        ''' <summary>
        ''' Returns True and fills staffData only when the staff row exists; otherwise staffData is
        ''' left as passed and resultText holds the message.
        ''' </summary>
        Public Shared Function StaffInfo(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByRef staffData As Staff_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = objDB.List("SELECT StaffFirstName, StaffLastName FROM staffs WHERE StaffID = @p0", objCnn, staffID)
            If dt.Rows.Count = 0 Then
                resultText = "Staff " & staffID & " not found"
                Return False
            End If
            staffData = New Staff_Data With {.StaffFirstName = dt.Rows(0)("StaffFirstName").ToString, .StaffLastName = dt.Rows(0)("StaffLastName").ToString}
            Return True
        End Function

    End Class

End Namespace
