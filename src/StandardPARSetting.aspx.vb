Imports System.Text
Imports System.Web
Imports System.Web.Mail
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports pRoMiSeLanguage
Imports POSInventoryPOROModule
Imports ClsWebInventory

Partial Class Inventory_PrefinishStock_StandardPARSetting
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Opened in Page_Load and closed in Page_Unload, so each request gets its own connection for
    ''' every database call the page makes.
    ''' </summary>
    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection
    Dim xUtilsFunc As New UtilityFunction
    Dim formatObject As New FormatClass
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Dim docData As POSInventoryPOROModule.Document_Data
    Dim InvC As System.Globalization.CultureInfo

    Dim ListLangData As New List(Of pRoMiSeLanguage.Language_Data)

    ''' <summary>
    ''' These defaults apply whenever the matching query-string value is missing or not numeric.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    
    Private msgSave As String = ""
    Private msgApprove As String = ""
    Private msgCancel As String = ""
    Private msgDelete As String = ""
    Private msgCheckHQ As String = ""
    Private materialFormat As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objCnn = objDB.EstablishConnection
        Dim ListInvList As List(Of Shop_Data)
        Dim StrDefault As String = ""

        If IsNumeric(Request.QueryString("LangID")) = True Then
            langID = CInt(Request.QueryString("LangID"))
        End If

        If IsNumeric(Request.QueryString("StaffID")) = True Then
            staffID = CInt(Request.QueryString("StaffID"))
        End If

        If IsNumeric(Request.QueryString("StaffRoleID")) = True Then
            staffRoleID = CInt(Request.QueryString("StaffRoleID"))
        End If


        ' InvenID is read after InventoryID, so when both are numeric, InvenID decides the
        ' inventory passed to objInv.
        If IsNumeric(Request.QueryString("InventoryID")) = True Then
                InvId = CInt(Request.QueryString("InventoryID"))
            End If

            ListInvList = New List(Of Shop_Data)
            ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, ListInvList, StrDefault)
            If IsNumeric(Request.QueryString("InvenID")) = True Then
                InvId = CInt(Request.QueryString("InvenID"))
            End If
            btnClosewindow.Attributes("onclick") = "window.close();"

            ' SetLanguage must run before DisplayPrefinishStandPAR, because the table header is
            ' built from the label texts it sets.
            SetLanguage()
            xUtilsFunc.FormatParam(formatObject, langID, objCnn)
            ' A fixed en-US culture is used to format PAR values, so 1234.5 always shows as
            ' "1,234.5" whatever the server culture is.
            InvC = New System.Globalization.CultureInfo("en-US")
            ' objInv and docData must exist before the dropdown loaders and the table builder run,
            ' because all of them call through objInv and pass docData.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

            docData = New POSInventoryPOROModule.Document_Data
            docData.DocumentType = 12
            docData.DocumentInventoryID = 1
            docData.ListMaterialBy = 0
            docData.GroupOfMaterialUseInThisDocument = ""
            docData.MaterialGroupType = 0
            materialFormat = "#,##0.##"
            ' The dropdowns are filled only on the first request; postbacks keep the user's
            ' selections. The department list starts out filtered by the first group in the list.
            If Not Page.IsPostBack Then
                hdfTotalrecord.Value = 0
                Call LoadPrefinishMaterialGroup()
                Call LoadPrefinishMaterialDept(CInt(ddlMaterialGroup.SelectedValue))
            End If
            ' This runs on every request, including postbacks, before any control event handler.
            ' Handlers that change data or filters then rebuild the table again.
            DisplayPrefinishStandPAR()
    End Sub
    ''' <summary>
    ''' Reads label texts from Resources\Language02.xml for the current langID. GetLangText supplies
    ''' the given fallback text when an entry is not found. Any failure, such as a list with too few
    ''' entries, stops the rest of the labels and shows the exception message in msgResponse.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim LanguageFile As String
            Dim LanguageFilePath As String

            LanguageFile = "Language02.xml"
            LanguageFilePath = Request.PhysicalApplicationPath
            LanguageFilePath = LanguageFilePath & "\Resources\"
            LanguageFilePath = LanguageFilePath & LanguageFile

            '---10009-1---
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 1, -1, langID, LanguageFilePath)
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 2, -1, langID, LanguageFilePath)
            lb1.Text = ListLangData(0).Lang
            '---10009-3---
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 3, -1, langID, LanguageFilePath)
            ' The three column labels come from fixed positions 0, 1 and 3 of the same list, so
            ' that list must contain at least four entries.
            lblMaterialCode.Text = ListLangData(0).Lang

            lblMaterialName.Text = ListLangData(1).Lang

            lblUnitName.Text = ListLangData(3).Lang

            lblPAR.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 17, "PAR")

            btnClosewindow.InnerText = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 18, "Close")

            cmdSaveMaterial.InnerText = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 15, "บันทึกวัตถุดิบ")

            ' msgCheckHQ is taken from position 4 of a different list.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10005, 5, -1, langID, LanguageFilePath)

            msgCheckHQ = ListLangData(4).Lang
        Catch ex As Exception
            msgResponse.Text = ex.Message
        End Try


    End Sub

    ''' <summary>
    ''' Builds the PAR table as raw HTML for the selected group and department. Each row has a text
    ''' box txtPAR_i and a hidden field hdf_Link_i, where i is the zero-based row index that
    ''' SavePrefinishStandardPAR later reads back.
    ''' </summary>
    Sub DisplayPrefinishStandPAR()
        Dim stockLevelAmount As Decimal
        Dim Ds As DataTable
        Dim i As Integer
        Dim sbStr As StringBuilder
        Dim linkParam, showstock As String


        Dim MaterialDeptID As String
        Dim MaterialGroupID As String

        ' A value of -1 comes only from the "-- Select --" placeholder, which is added when a list
        ' is empty or fails to load; it becomes an empty filter string.
        If ddlMaterialGroup.SelectedValue = -1 Then
            MaterialGroupID = ""
        Else
            MaterialGroupID = ddlMaterialGroup.SelectedValue
        End If

        If ddlMaterialDept.SelectedValue = -1 Then
            MaterialDeptID = ""
        Else
            MaterialDeptID = ddlMaterialDept.SelectedValue
        End If

        Ds = objInv.PrefinishDocument_GetStandardPARSettingDataTable(MaterialGroupID, MaterialDeptID)

        sbStr = New StringBuilder
        Dim rowIndex As Integer = 0


        sbStr.Append("<table class=""adminlist"" cellspacing=""1"">")
        sbStr.Append("<thead>")
        sbStr.Append("<tr style=""height:30px;"">")
        sbStr.Append("<th style=""width:5%;"">#</th>")
        sbStr.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lblMaterialCode.Text & "</th>")
        sbStr.Append(" <th nowrap=""nowrap"">" & lblMaterialName.Text & "</th>")
        sbStr.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lblPAR.Text & "</th>")
        sbStr.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lblUnitName.Text & "</th>")
        sbStr.Append("</tr>")
        sbStr.Append("</thead>")
        sbStr.Append("<tbody>")

        For i = 0 To Ds.Rows.Count - 1

            ' The row classes alternate, starting with row1 for the first data row.
            If rowIndex = 0 Then
                sbStr.Append("<tr class=""row1"" >")
                rowIndex = 1
            Else
                sbStr.Append("<tr class=""row0"" >")
                rowIndex = 0
            End If

            sbStr.Append("<td style=""text-align:center;"">" & i + 1 & ".</td>")
            sbStr.Append("<td>" & Ds.Rows(i).Item("MaterialCode") & "</a></td>")
            sbStr.Append("<td>" & Ds.Rows(i).Item("MaterialName") & "</td>")

            ' A NULL PAR leaves the box empty. SavePrefinishStandardPAR skips an empty box because
            ' it is not numeric.
            If IsDBNull(Ds.Rows(i).Item("PARSmallAmount")) Then
                showstock = ""
            Else
                stockLevelAmount = CDec(Ds.Rows(i).Item("PARSmallAmount"))
                ' A zero small ratio is replaced by 1 in the row itself, so both the division
                ' below and the hidden link value use 1.
                If Ds.Rows(i).Item("UnitSmallRatio") = 0 Then
                    Ds.Rows(i).Item("UnitSmallRatio") = 1
                End If
                ' Converts the stored PAR into the large unit shown in the last column. For
                ' example, PARSmallAmount 24 with UnitLargeRatio 1 and UnitSmallRatio 12 gives 24
                ' × 1 / 12 = 2, shown as "2".
                stockLevelAmount = stockLevelAmount * Ds.Rows(i).Item("UnitLargeRatio") / Ds.Rows(i).Item("UnitSmallRatio")
                showstock = stockLevelAmount.ToString(materialFormat, InvC)
            End If
            ' The hidden value has the form MaterialID:UnitLargeID:UnitSmallID:UnitSmallRatio, for
            ' example "15:3:4:12". The save routine splits it on ":" in this same order.
            linkParam = Ds.Rows(i).Item("MaterialID") & ":" & Ds.Rows(i).Item("UnitLargeID") & ":" & Ds.Rows(i).Item("UnitSmallID") & ":" & Ds.Rows(i).Item("UnitSmallRatio")


            sbStr.Append("<td style=""text-align:center;""><input class=""txtMV"" name=""txtPAR_" & i & """ type=""text"" id=""txtPAR_" & i & """ style=""width:100%;"" value=""" & showstock & """><input name=""hdf_Link_" & i & """ type=""hidden"" id=""hdf_Link_" & i & """ value=""" & linkParam & """></td>")


            sbStr.Append("<td>   " & Ds.Rows(i).Item("UnitLargeName") & "</td>")

            sbStr.Append("</tr>")
        Next
        ' The row count is stored so that a save postback knows how many txtPAR_i and hdf_Link_i
        ' pairs to read.
        hdfTotalrecord.Value = Ds.Rows.Count
        sbStr.Append("</tbody>")
        sbStr.Append("<tfoot>")
        sbStr.Append("<tr>")
        sbStr.Append("<td></td>")
        sbStr.Append("</tr>")
        sbStr.Append("</tfoot>")
        sbStr.Append("</table>")

        responseText.InnerHtml = sbStr.ToString
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub
    ''' <summary>
    ''' Fills and returns a new list for the given group, using the page's docData. resultText
    ''' receives any message from objInv.
    ''' </summary>
    Public Function ListSelectMaterialDetail(ByVal groupOfMaterialID As String, ByRef resultText As String) As List(Of POSInventoryPOROModule.MaterialWithDocDetail_Data)
        Dim listMaterial As New List(Of POSInventoryPOROModule.MaterialWithDocDetail_Data)
        objInv.MaterialWithDocDetail_ListSelectMaterialDetail(groupOfMaterialID, docData, listMaterial, resultText)

        Return listMaterial
    End Function
    ''' <summary>
    ''' Rebuilds the group dropdown from objInv. If the call fails or returns nothing, a single "--
    ''' Select --" item with value -1 is used instead.
    ''' </summary>
    Sub LoadPrefinishMaterialGroup()
        Dim materialGroup As ListItem
        Dim listMaterialGroup As List(Of ListMaterialGroup_Data)
        Dim resultText As String = ""
        listMaterialGroup = New List(Of ListMaterialGroup_Data)
        ddlMaterialGroup.Items.Clear() 'clear tab Group of usage
        If objInv.Material_ListPrefinishMaterialGroup(docData, listMaterialGroup, resultText) = True Then
            If listMaterialGroup.Count > 0 Then
                Dim i As Integer
                For i = 0 To listMaterialGroup.Count - 1
                    materialGroup = New ListItem
                    materialGroup.Text = listMaterialGroup.Item(i).MaterialGroupName
                    materialGroup.Value = listMaterialGroup.Item(i).MaterialGroupID
                    ddlMaterialGroup.Items.Add(materialGroup)
                Next
            Else
                ddlMaterialGroup.Items.Insert(0, "-- Select --")
                ddlMaterialGroup.Items(0).Value = -1
            End If
        Else
            ddlMaterialGroup.Items.Insert(0, "-- Select --")
            ddlMaterialGroup.Items(0).Value = -1
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as the group loader, filtered by materialGroupID. Clearing the items resets the
    ''' selection to the first department.
    ''' </summary>
    Sub LoadPrefinishMaterialDept(ByVal materialGroupID As Integer)
        Dim materialdept As ListItem
        Dim listMaterialDept As List(Of ListMaterialDept_Data)
        Dim resultText As String = ""

        listMaterialDept = New List(Of ListMaterialDept_Data)
        ddlMaterialDept.Items.Clear() 'clear tab Group of usage
        If objInv.Material_ListPrefinishMaterialDept(materialGroupID, docData, listMaterialDept, resultText) = True Then
            If listMaterialDept.Count > 0 Then
                Dim i As Integer
                For i = 0 To listMaterialDept.Count - 1
                    materialdept = New ListItem
                    materialdept.Text = listMaterialDept.Item(i).MaterialDeptName
                    materialdept.Value = listMaterialDept.Item(i).MaterialDeptID
                    ddlMaterialDept.Items.Add(materialdept)
                Next
            Else
                ddlMaterialDept.Items.Insert(0, "-- Select --")
                ddlMaterialDept.Items(0).Value = -1
            End If
        Else
            ddlMaterialDept.Items.Insert(0, "-- Select --")
            ddlMaterialDept.Items(0).Value = -1
        End If
    End Sub
    ''' <summary>
    ''' Page_Load has already drawn the table with the old department. The department list is
    ''' reloaded for the new group and the table is then drawn again with the first department
    ''' selected.
    ''' </summary>
    Protected Sub ddlMaterialGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlMaterialGroup.SelectedIndexChanged
        Call LoadPrefinishMaterialDept(CInt(ddlMaterialGroup.SelectedValue))
        Call DisplayPrefinishStandPAR()
    End Sub

    Protected Sub ddlMaterialDept_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlMaterialDept.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Reloads the material list for the group, changes the amount of the entry at updateIndex,
    ''' then writes the whole list back. updateIndex must be a valid index into the list, otherwise
    ''' the list access throws. An empty list or a failed load leaves the data unchanged.
    ''' </summary>
    Public Sub UpdateMaterialWithDocDetailForTransferRequest(ByVal groupOfMaterialID As String, ByVal updateIndex As Integer, ByVal materialAmount As Decimal, ByRef resultText As String)
        Dim materialList As New List(Of MaterialWithDocDetail_Data)
        Dim materialChoose As New MaterialWithDocDetail_Data
        Dim result As Boolean
        result = objInv.MaterialWithDocDetail_ListSelectMaterialDetail(groupOfMaterialID, docData, materialList, resultText)
        If result = True Then
            If materialList.Count > 0 Then
                objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(materialList.Item(updateIndex), materialAmount)
                objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(materialList, docData, False, resultText)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same as the overload above, but it works on a list the caller supplies instead of loading
    ''' one.
    ''' </summary>
    Public Sub UpdateMaterialWithDocDetailForTransferRequest(ByVal materialList As List(Of MaterialWithDocDetail_Data), ByVal updateIndex As Integer, ByVal materialAmount As Decimal, ByRef resultText As String)
        If materialList.Count > 0 Then
            objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(materialList.Item(updateIndex), materialAmount)
            objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(materialList, docData, False, resultText)
        End If
    End Sub
    Protected Sub cmdSaveMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveMaterial.ServerClick
        Call SavePrefinishStandardPAR()
    End Sub
    ''' <summary>
    ''' Reads each posted row by index up to hdfTotalrecord. A row is included only if its link has
    ''' at least four numeric parts and its PAR text is numeric. For example, "2" with "15:3:4:12"
    ''' adds material 15 with amount 2, large unit 3, small unit 4 and ratio 12.
    ''' </summary>
    Sub SavePrefinishStandardPAR()
        Dim i As Integer
        Dim strValueLink, strTXT() As String
        Dim strPARtext As String
        Dim resultText As String = ""
        Dim materialList As New List(Of PrefinishMaterialForUpdateStandardPAR_Data)
        ' hdfTotalrecord holds the row count from the last rendering, so the posted field names
        ' match that table's row indexes.
        If CDbl(hdfTotalrecord.Value) > 0 Then
            For i = 0 To hdfTotalrecord.Value - 1
                strPARtext = Request.Form("txtPAR_" & i)
                strValueLink = Request.Form("hdf_Link_" & i)
                strTXT = Split(strValueLink, ":")
                If strTXT.Length >= 4 Then
                    If IsNumeric(strTXT(0)) And IsNumeric(strTXT(1)) And IsNumeric(strTXT(2)) And IsNumeric(strTXT(3)) And IsNumeric(strPARtext) Then
                        materialList.Add(PrefinishMaterialForUpdateStandardPAR_Data.NewMaterialForUpdateStandardPAR(CInt(strTXT(0)), CDec(strPARtext), CInt(strTXT(1)), CInt(strTXT(2)), CInt(strTXT(3))))
                    End If
                End If
            Next
            ' Nothing is sent when no row is valid. A return of 0 shows resultText and exits
            ' without redrawing, so the table Page_Load drew from the stored data stays on screen.
            ' Otherwise the message is cleared and the table is drawn again with the saved values.
            If materialList.Count <> 0 Then
                Dim returnvalue As Integer = objInv.PrefinishDocument_UpdateStandardPARSetting(materialList, resultText)
                If returnvalue = 0 Then
                    msgResponse.Text = resultText
                    Exit Sub
                Else
                    msgResponse.Text = ""
                End If
            End If
        End If
        Call DisplayPrefinishStandPAR()
    End Sub

End Class
