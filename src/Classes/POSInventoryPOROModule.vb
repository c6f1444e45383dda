Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule

    Public Class Document_Data
        Public DocumentType As Integer
        Public DocumentInventoryID As Integer
        Public ListMaterialBy As Integer
        Public GroupOfMaterialUseInThisDocument As String
        Public MaterialGroupType As Integer
    End Class

    Public Class ListMaterialGroup_Data
        Public MaterialGroupID As Integer
        Public MaterialGroupName As String
    End Class

    Public Class ListMaterialDept_Data
        Public MaterialDeptID As Integer
        Public MaterialDeptName As String
    End Class

    Public Class MaterialWithDocDetail_Data
        Public MaterialID As Integer
        Public MaterialAmount As Decimal
    End Class

    Public Class PrefinishMaterialForUpdateStandardPAR_Data
        Public MaterialID As Integer
        Public PARAmount As Decimal
        Public UnitLargeID As Integer
        Public UnitSmallID As Integer
        Public UnitSmallRatio As Integer

        ''' <summary>
        ''' Gathers one edited row for PrefinishDocument_UpdateStandardPARSetting, which reads only
        ''' its MaterialID, PARAmount and UnitSmallRatio.
        ''' </summary>
        Public Shared Function NewMaterialForUpdateStandardPAR(ByVal materialID As Integer, ByVal parAmount As Decimal, ByVal unitLargeID As Integer, ByVal unitSmallID As Integer, ByVal unitSmallRatio As Integer) As PrefinishMaterialForUpdateStandardPAR_Data
            Return New PrefinishMaterialForUpdateStandardPAR_Data With {.MaterialID = materialID, .PARAmount = parAmount, .UnitLargeID = unitLargeID, .UnitSmallID = unitSmallID, .UnitSmallRatio = unitSmallRatio}
        End Function
    End Class

    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' These are fixed at construction. inventoryID scopes the PAR queries, while the document
        ''' methods take their inventory from Document_Data instead.
        ''' </summary>
        Private objDB As CDBUtil
        Private objCnn As MySqlConnection
        Private staffID, inventoryID, langID As Integer

        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.inventoryID = inventoryID
            Me.langID = langID
        End Sub

        'A command on the module's connection with the values as @p0, @p1, ...
        Private Function NewCommand(ByVal sqlText As String, ByVal ParamArray paramValues() As Object) As MySqlCommand
            Dim objCmd As New MySqlCommand(sqlText, objCnn)
            For i As Integer = 0 To paramValues.Length - 1
                ' Names follow argument order, so each @p number in the SQL must match a value's
                ' position. A value may be used more than once, as @p3 is in the detail insert.
                objCmd.Parameters.AddWithValue("@p" & i, paramValues(i))
            Next
            Return objCmd
        End Function

        'Reads each row of the query into the list; False with the reason in resultText on failure
        Private Function FillList(Of T)(ByVal itemList As List(Of T), ByVal readItem As Func(Of MySqlDataReader, T), ByRef resultText As String, ByVal sqlText As String, ByVal ParamArray paramValues() As Object) As Boolean
            Try
                Using objReader As MySqlDataReader = NewCommand(sqlText, paramValues).ExecuteReader()
                    While objReader.Read()
                        itemList.Add(readItem(objReader))
                    End While
                End Using
                Return True
            Catch ex As Exception
                ' Rows read before the failure stay in itemList, so a False result can come with a
                ' partly filled list.
                resultText = ex.Message
                Return False
            End Try
        End Function

        Public Function Material_ListPrefinishMaterialGroup(ByVal docData As Document_Data, ByVal listMaterialGroup As List(Of ListMaterialGroup_Data), ByRef resultText As String) As Boolean
            Return FillList(listMaterialGroup, Function(r) New ListMaterialGroup_Data With {.MaterialGroupID = r.GetInt32(0), .MaterialGroupName = r.GetString(1)}, resultText,
                "SELECT MaterialGroupID, MaterialGroupName FROM materialgroup WHERE IsPrefinish=1 ORDER BY MaterialGroupID")
        End Function

        Public Function Material_ListPrefinishMaterialDept(ByVal materialGroupID As Integer, ByVal docData As Document_Data, ByVal listMaterialDept As List(Of ListMaterialDept_Data), ByRef resultText As String) As Boolean
            ' Departments are filtered by group only; their own prefinish state is not checked.
            Return FillList(listMaterialDept, Function(r) New ListMaterialDept_Data With {.MaterialDeptID = r.GetInt32(0), .MaterialDeptName = r.GetString(1)}, resultText,
                "SELECT MaterialDeptID, MaterialDeptName FROM materialdept WHERE MaterialGroupID=@p0 ORDER BY MaterialDeptID", materialGroupID)
        End Function

        'The inventory's prefinish materials of the group and department; an empty string filters nothing
        Public Function PrefinishDocument_GetStandardPARSettingDataTable(ByVal materialGroupID As String, ByVal materialDeptID As String) As DataTable
            Dim dtMaterial As New DataTable
            ' Group and department arrive as strings so that '' can switch their filter off. A
            ' material with no materialpar row for this inventory still appears, with
            ' PARSmallAmount NULL.
            Dim objAdapter As New MySqlDataAdapter(NewCommand("SELECT m.MaterialID, m.MaterialCode, m.MaterialName, p.PARSmallAmount, m.UnitLargeID, u.UnitName AS UnitLargeName, m.UnitLargeRatio, m.UnitSmallID, m.UnitSmallRatio " &
                "FROM materials m INNER JOIN materialgroup g ON g.MaterialGroupID=m.MaterialGroupID LEFT JOIN unit u ON u.UnitID=m.UnitLargeID " &
                "LEFT JOIN materialpar p ON p.MaterialID=m.MaterialID AND p.InventoryID=@p0 " &
                "WHERE g.IsPrefinish=1 AND (@p1='' OR m.MaterialGroupID=@p1) AND (@p2='' OR m.MaterialDeptID=@p2) ORDER BY m.MaterialCode", inventoryID, materialGroupID, materialDeptID))
            objAdapter.Fill(dtMaterial)
            Return dtMaterial
        End Function

        'Stores each PAR, typed in the large unit, as PARSmallAmount: the page shows PARSmallAmount * UnitLargeRatio / UnitSmallRatio
        Public Function PrefinishDocument_UpdateStandardPARSetting(ByVal materialList As List(Of PrefinishMaterialForUpdateStandardPAR_Data), ByRef resultText As String) As Integer
            ' The rows are written inside one transaction, which is committed after the last row
            ' and rolled back on the first error.
            Dim objTrans As MySqlTransaction = objCnn.BeginTransaction()
            Try
                For Each material As PrefinishMaterialForUpdateStandardPAR_Data In materialList
                    ' The conversion happens in SQL as PARAmount times UnitSmallRatio divided by
                    ' the material's UnitLargeRatio, the inverse of what the page shows. For a
                    ' material whose UnitSmallRatio is 12 times its UnitLargeRatio, typing 3
                    ' stores 36. A MaterialID that is missing from materials inserts nothing and
                    ' raises no error, and an existing row with the same key has its
                    ' PARSmallAmount replaced.
                    NewCommand("INSERT INTO materialpar (InventoryID, MaterialID, PARSmallAmount) SELECT @p0, MaterialID, @p1 * @p2 / UnitLargeRatio FROM materials WHERE MaterialID=@p3 " &
                        "ON DUPLICATE KEY UPDATE PARSmallAmount=VALUES(PARSmallAmount)", inventoryID, material.PARAmount, material.UnitSmallRatio, material.MaterialID).ExecuteNonQuery()
                Next
                objTrans.Commit()
                ' Success is reported as 1 and failure as 0, not as a Boolean like the other
                ' methods.
                Return 1
            Catch ex As Exception
                objTrans.Rollback()
                resultText = ex.Message
                Return 0
            End Try
        End Function

        'The group's materials, each with the amount that the document already holds for it
        Public Function MaterialWithDocDetail_ListSelectMaterialDetail(ByVal groupOfMaterialID As String, ByVal docData As Document_Data, ByVal materialList As List(Of MaterialWithDocDetail_Data), ByRef resultText As String) As Boolean
            ' The values bind as @p0 for the group, @p1 for the document type and @p2 for the
            ' inventory. Every material of the group appears, with 0 where the document has no
            ' detail row for it.
            Return FillList(materialList, Function(r) New MaterialWithDocDetail_Data With {.MaterialID = r.GetInt32(0), .MaterialAmount = r.GetDecimal(1)}, resultText,
                "SELECT m.MaterialID, IFNULL(d.MaterialAmount, 0) FROM materials m LEFT JOIN docdetail d ON d.MaterialID=m.MaterialID " &
                "AND d.DocumentType=@p1 AND d.InventoryID=@p2 WHERE m.MaterialGroupID=@p0 ORDER BY m.MaterialID", groupOfMaterialID, docData.DocumentType, docData.DocumentInventoryID)
        End Function

        Public Sub MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(ByVal material As MaterialWithDocDetail_Data, ByVal materialAmount As Decimal)
            ' This changes only the in-memory item; nothing reaches the database until the list is
            ' passed to MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase.
            material.MaterialAmount = materialAmount
        End Sub

        'Stores the list's amounts as the document's detail rows; clearDocDetailFirst drops the document's other rows first
        Public Function MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(ByVal materialList As List(Of MaterialWithDocDetail_Data), ByVal docData As Document_Data, ByVal clearDocDetailFirst As Boolean, ByRef resultText As String) As Boolean
            Try
                ' Without the delete, the document's rows for materials absent from the list keep
                ' their amounts. The statements are not wrapped together, so a failure partway
                ' leaves the delete and the rows already written in place.
                If clearDocDetailFirst Then NewCommand("DELETE FROM docdetail WHERE DocumentType=@p0 AND InventoryID=@p1", docData.DocumentType, docData.DocumentInventoryID).ExecuteNonQuery()
                For Each material As MaterialWithDocDetail_Data In materialList
                    ' An existing row with the same key gets the new amount, so saving the same
                    ' list twice gives the same result; amounts of 0 are written too.
                    NewCommand("INSERT INTO docdetail (DocumentType, InventoryID, MaterialID, MaterialAmount) VALUES (@p0, @p1, @p2, @p3) ON DUPLICATE KEY UPDATE MaterialAmount=@p3",
                        docData.DocumentType, docData.DocumentInventoryID, material.MaterialID, material.MaterialAmount).ExecuteNonQuery()
                Next
                Return True
            Catch ex As Exception
                resultText = ex.Message
                Return False
            End Try
        End Function
    End Class

End Namespace
