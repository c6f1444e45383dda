Imports System.Collections.Specialized
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule
Imports Xunit

'Runs against the site that start.sh serves and the database it sets up
Public Class StandardPARSettingTests
    ''' <summary>
    ''' Tests the standard PAR page over HTTP and the module directly, checking the page's lists,
    ''' texts and saved values against the database. The constructor rewrites the test tables, Open
    ''' fetches the page in a language, and PostBack replays a form post from a fetched page. Rows,
    ''' Options and Texts then pick values out of the returned HTML with regular expressions, and
    ''' Execute reads stored values on the same connection.
    ''' </summary>
    Const PageUrl As String = "http://localhost:8080/StandardPARSetting.aspx?InvenID=1&StaffID=2&StaffRoleID=2&LangID="
    ''' <summary>
    ''' The connection is opened per test instance through CDBUtil, so the test run needs the
    ''' POSConnection entry too.
    ''' </summary>
    Private objCnn As MySqlConnection = New CDBUtil().EstablishConnection()

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this reset gives every test the same rows
    ''' whatever earlier tests changed.
    ''' </summary>
    Public Sub New()
        'Prefinish groups 1 and 2 with their departments, group 3 not prefinish; 12 bottles to a box; PARs of inventories 1 and 2
        Execute("DELETE FROM materialgroup; DELETE FROM materialdept; DELETE FROM unit; DELETE FROM materials; DELETE FROM materialpar; DELETE FROM docdetail;" &
            "INSERT INTO materialgroup VALUES (1,'Sauce',1),(2,'Dough',1),(3,'Drinks',0); INSERT INTO materialdept VALUES (11,1,'Kitchen'),(12,1,'Bar'),(21,2,'Bakery'),(22,2,'Pastry');" &
            "INSERT INTO unit VALUES (1,'Bottle'),(2,'Box'); INSERT INTO materialpar VALUES (1,101,24),(2,102,48);" &
            "INSERT INTO materials VALUES (101,'S01','Tomato sauce',1,11,1,2,12,1),(102,'S02','Chili sauce',1,11,1,2,12,1),(103,'S03','Syrup',1,12,1,2,1,1)," &
            "(201,'D01','Pizza dough',2,21,1,2,1,1),(202,'D02','Puff pastry',2,22,1,2,1,1),(301,'X01','Cola',3,11,1,2,1,1)")
    End Sub

    Private Function Execute(ByVal sqlText As String) As Object
        ' ExecuteScalar returns the first column of the first row, or Nothing for statements that
        ' return no rows.
        Return New MySqlCommand(sqlText, objCnn).ExecuteScalar()
    End Function

    Private Shared Function Open(ByVal langID As Integer) As String
        Return New WebClient With {.Encoding = Encoding.UTF8}.DownloadString(PageUrl & langID)
    End Function

    'Posts the page's form back as a browser does, with the fields given as name, value, name, value, ...
    Private Shared Function PostBack(ByVal html As String, ByVal eventTarget As String, ByVal ParamArray fields() As String) As String
        ' The form is filled from hidden inputs, then selected options, then the event target,
        ' then the given pairs, so a later source overwrites an earlier field of the same name.
        Dim form As New NameValueCollection
        ' Only inputs whose name attribute comes before their value attribute are picked up.
        For Each m As Match In Regex.Matches(html, "<input[^>]*?name=""([^""]+)""[^>]*?value=""([^""]*)""")
            form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' A select with no selected option, or with value written before selected, is left out of
        ' the form.
        For Each m As Match In Regex.Matches(html, "<select name=""([^""]+)""(?:(?!</select>).)*?selected=""selected"" value=""([^""]*)""", RegexOptions.Singleline)
            form(m.Groups(1).Value) = m.Groups(2).Value
        Next
        form("__EVENTTARGET") = eventTarget
        ' fields must hold an even count; an odd count makes fields(i + 1) run past the end.
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        ' Posts always go to LangID 2, whatever language the html was fetched in.
        Return Encoding.UTF8.GetString(New WebClient().UploadValues(PageUrl & "2", form))
    End Function

    Private Shared Function Rows(ByVal html As String) As String()
        ' Each match gives code|name|PAR box value|unit, with an empty third part when no PAR is
        ' shown.
        Return (From m As Match In Regex.Matches(html, "<td>([^<]*)</a></td><td>([^<]*)</td>.*?value=""([^""]*)"">.*?<td>\s*([^<]*)</td>")
                Select m.Groups(1).Value & "|" & m.Groups(2).Value & "|" & m.Groups(3).Value & "|" & m.Groups(4).Value).ToArray()
    End Function

    Private Shared Function Options(ByVal html As String, ByVal listID As String) As String
        Dim listHtml As String = Regex.Match(html, "<select name=""" & listID & """.*?</select>", RegexOptions.Singleline).Value
        ' Only the first list with that name is read.
        Return String.Join("|", From m As Match In Regex.Matches(listHtml, ">([^<]+)</option>") Select m.Groups(1).Value)
    End Function

    Private Shared Function Texts(ByVal html As String, ByVal tag As String) As String
        Return String.Join("|", From m As Match In Regex.Matches(html, "<" & tag & "[^>]*>([^<]*)</" & tag & ">") Select m.Groups(1).Value)
    End Function

    <Fact>
    Public Sub PageListsTheFirstGroupAndDepartmentWithPARInLargeUnit()
        ' Group 1 and its department 11 come first. Syrup is in department 12 and Cola is in a
        ' group that is not prefinish, so only two rows show. Tomato sauce's stored 24 shows as 2
        ' boxes, and Chili sauce has a PAR only in inventory 2, so its box is empty.
        Dim html As String = Open(2)
        Assert.Equal("Sauce|Dough", Options(html, "ddlMaterialGroup"))
        Assert.Equal("Kitchen|Bar", Options(html, "ddlMaterialDept"))
        Assert.Equal({"S01|Tomato sauce|2|Box", "S02|Chili sauce||Box"}, Rows(html))
        'Without InvenID, the numeric InventoryID chooses the inventory
        html = New WebClient().DownloadString(PageUrl.Replace("InvenID=1", "InventoryID=2") & "2")
        Assert.Equal({"S01|Tomato sauce||Box", "S02|Chili sauce|4|Box"}, Rows(html))
    End Sub

    <Fact>
    Public Sub PageWithoutPrefinishGroupOpensWithSelectItems()
        ' With no prefinish group, both lists fall back to their placeholder item and no material
        ' is listed.
        Execute("UPDATE materialgroup SET IsPrefinish=0")
        Dim html As String = Open(2)
        Assert.Equal("-- Select --", Options(html, "ddlMaterialGroup"))
        Assert.Equal("-- Select --", Options(html, "ddlMaterialDept"))
        Assert.Empty(Rows(html))
    End Sub

    <Fact>
    Public Sub TextsComeFromTheLanguageFileInTheAskedLanguage()
        Dim html As String = Open(1)
        ' Language 1 and language 2 draw different texts for the headers, title label and buttons
        ' from the same file.
        Assert.Equal("#|รหัสวัตถุดิบ|ชื่อวัตถุดิบ|ค่า PAR|หน่วย", Texts(html, "th"))
        Assert.Contains("<span id=""lb1"">ตั้งค่า PAR มาตรฐาน</span>", html)
        Assert.Equal("บันทึกวัตถุดิบ|ปิด", Texts(html, "button"))
        html = Open(2)
        Assert.Equal("#|Material Code|Material Name|Standard PAR|Unit", Texts(html, "th"))
        Assert.Contains("<span id=""lb1"">Standard PAR Setting</span>", html)
        Assert.Equal("Save Material|Close", Texts(html, "button"))
    End Sub

    <Fact>
    Public Sub GetLangTextFallsBackToTheDefault()
        Dim listLang As New List(Of pRoMiSeLanguage.Language_Data) From {New pRoMiSeLanguage.Language_Data With {.TextID = 17, .Lang = "PAR"}}
        ' Only TextID 17 is in the list, so asking for 18 returns the given default.
        Assert.Equal("Close", ClsWebInventory.InventoryUtil.GetLangText(listLang, 18, "Close"))
    End Sub

    <Fact>
    Public Sub GroupAndDepartmentChangesFilterTheList()
        ' Choosing group 2 reloads the departments and lists only the first department's
        ' materials, so Puff pastry in department 22 is absent until that department is chosen.
        Dim html As String = PostBack(Open(2), "ddlMaterialGroup", "ddlMaterialGroup", "2")
        Assert.Equal("Bakery|Pastry", Options(html, "ddlMaterialDept"))
        Assert.Equal({"D01|Pizza dough||Box"}, Rows(html))
        html = PostBack(html, "ddlMaterialDept", "ddlMaterialDept", "22")
        Assert.Equal({"D02|Puff pastry||Box"}, Rows(html))
    End Sub

    <Fact>
    Public Sub SaveStoresThePARInSmallUnits()
        ' With 12 bottles to a box, 3 and 5 boxes store 36 and 60, and inventory 2's row for Chili
        ' sauce keeps its 48.
        Dim html As String = PostBack(Open(2), "cmdSaveMaterial", "txtPAR_0", "3", "txtPAR_1", "5")
        Assert.Equal({"S01|Tomato sauce|3|Box", "S02|Chili sauce|5|Box"}, Rows(html))
        Assert.Equal(36D, CDec(Execute("SELECT PARSmallAmount FROM materialpar WHERE InventoryID=1 AND MaterialID=101")))
        Assert.Equal(60D, CDec(Execute("SELECT PARSmallAmount FROM materialpar WHERE InventoryID=1 AND MaterialID=102")))
        Assert.Equal(48D, CDec(Execute("SELECT PARSmallAmount FROM materialpar WHERE InventoryID=2 AND MaterialID=102")))
        ' A fresh request reads the stored values back in boxes.
        Assert.Equal({"S01|Tomato sauce|3|Box", "S02|Chili sauce|5|Box"}, Rows(Open(2)))
    End Sub

    <Fact>
    Public Sub SaveSkipsARowWhosePARIsNotANumber()
        ' The non-number leaves Tomato sauce at its stored 24, still shown as 2, while the other
        ' row is saved.
        Dim html As String = PostBack(Open(2), "cmdSaveMaterial", "txtPAR_0", "abc", "txtPAR_1", "1")
        Assert.Equal({"S01|Tomato sauce|2|Box", "S02|Chili sauce|1|Box"}, Rows(html))
        Assert.Equal(24D, CDec(Execute("SELECT PARSmallAmount FROM materialpar WHERE InventoryID=1 AND MaterialID=101")))
    End Sub

    <Fact>
    Public Sub SaveThatFailsShowsTheReasonAndStoresNothing()
        ' A zero UnitLargeRatio is expected to make the second row's insert fail, leaving a
        ' message and Tomato sauce rolled back to its 24.
        Execute("UPDATE materials SET UnitLargeRatio=0 WHERE MaterialID=102")
        Dim html As String = PostBack(Open(2), "cmdSaveMaterial", "txtPAR_0", "3", "txtPAR_1", "5")
        Assert.Matches("<span id=""msgResponse"">[^<]+</span>", html)
        Assert.Equal(24D, CDec(Execute("SELECT PARSmallAmount FROM materialpar WHERE InventoryID=1 AND MaterialID=101")))
    End Sub

    <Fact>
    Public Sub TransferRequestAmountsAreStoredAsTheDocumentDetail()
        'As the page calls the module: its docData and the group of two materials
        Dim objInv As New POSInventoryPOROModule.POSInventoryPOROModule(New CDBUtil, objCnn, 2, 1, 2)
        ' The two methods used here read only DocumentType and DocumentInventoryID.
        Dim docData As New Document_Data With {.DocumentType = 12, .DocumentInventoryID = 1, .ListMaterialBy = 0, .GroupOfMaterialUseInThisDocument = "", .MaterialGroupType = 0}
        Dim resultText As String = ""
        Dim materialList As New List(Of MaterialWithDocDetail_Data)
        Assert.True(objInv.MaterialWithDocDetail_ListSelectMaterialDetail("2", docData, materialList, resultText))
        ' No detail rows exist after the reset, so both amounts read as 0.
        Assert.Equal({"201:0", "202:0"}, From m In materialList Select m.MaterialID & ":" & CInt(m.MaterialAmount))
        objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(materialList.Item(1), 5)
        ' clearDocDetailFirst is False, so rows are only inserted or updated, and material 201 is
        ' stored with 0 as well.
        objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(materialList, docData, False, resultText)
        materialList = New List(Of MaterialWithDocDetail_Data)
        objInv.MaterialWithDocDetail_ListSelectMaterialDetail("2", docData, materialList, resultText)
        Assert.Equal({"201:0", "202:5"}, From m In materialList Select m.MaterialID & ":" & CInt(m.MaterialAmount))
    End Sub
End Class
