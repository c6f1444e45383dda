Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports pRoMiSeLanguage

Namespace ClsWebInventory

    ''' <summary>
    ''' Loads the shops linked to a staff role and picks a default, and looks up a text by its
    ''' number in a loaded language list. InventoryDefault appends to a list the caller owns and
    ''' sets the default from that list's first entry. GetLangText is a linear search that falls
    ''' back to a given text.
    ''' </summary>
    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopName As String
    End Class

    Public Class Shops
        'The inventories that the staff role may use; the first of them is the default
        Public Shared Sub InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal listInventory As List(Of Shop_Data), ByRef strDefault As String)
            ' Ordering by ShopID makes the default the role's lowest-numbered shop.
            Dim objCmd As New MySqlCommand("SELECT s.ShopID, s.ShopName FROM shops s INNER JOIN staffroleinventory r ON r.ShopID=s.ShopID WHERE r.StaffRoleID=@StaffRoleID ORDER BY s.ShopID", objCnn)
            objCmd.Parameters.AddWithValue("@StaffRoleID", staffRoleID)
            Using objReader As MySqlDataReader = objCmd.ExecuteReader()
                While objReader.Read()
                    ' Rows are appended, so a list that already holds entries keeps them and may
                    ' end up holding the same shop twice.
                    listInventory.Add(New Shop_Data With {.ShopID = objReader.GetInt32(0), .ShopName = objReader.GetString(1)})
                End While
            End Using
            ' With no linked shop, strDefault is left as the caller passed it.
            If listInventory.Count > 0 Then strDefault = CStr(listInventory(0).ShopID)
        End Sub
    End Class

    Public Class InventoryUtil
        'The text with that number in the list, else the default
        Public Shared Function GetLangText(ByVal listLang As List(Of Language_Data), ByVal textID As Integer, ByVal defaultText As String) As String
            For Each langData As Language_Data In listLang
                ' If several entries share the number, the first one wins.
                If langData.TextID = textID Then Return langData.Lang
            Next
            Return defaultText
        End Function
    End Class

End Namespace
