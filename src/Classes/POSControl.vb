Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Opens the database connection and reads a language's date and number display formats into a
    ''' FormatClass. The connection that EstablishConnection returns is already open, and
    ''' FormatParam and the other modules run their commands on it. Closing it is left to the
    ''' caller.
    ''' </summary>
    Public Class CDBUtil
        'Opens the connection named POSConnection in Web.config
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POSConnection").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function
    End Class

    Public Class FormatClass
        ''' <summary>
        ''' These defaults stay in force when the language has no format row.
        ''' </summary>
        Public DateFormat As String = "dd/MM/yyyy"
        Public NumberFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction
        'Fills formatObject with the display formats of the language
        Public Sub FormatParam(ByVal formatObject As FormatClass, ByVal langID As Integer, ByVal objCnn As MySqlConnection)
            Dim objCmd As New MySqlCommand("SELECT DateFormat, NumberFormat FROM languageformat WHERE LangID=@LangID", objCnn)
            objCmd.Parameters.AddWithValue("@LangID", langID)
            Using objReader As MySqlDataReader = objCmd.ExecuteReader()
                ' Only the first row is read; if there is no row, both formats stay unchanged.
                If objReader.Read() Then
                    formatObject.DateFormat = objReader.GetString(0)
                    formatObject.NumberFormat = objReader.GetString(1)
                End If
            End Using
        End Sub
    End Class

End Namespace
