Imports System.Configuration
Imports System.Data.Odbc

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        ''' <summary>
        ''' Opens an ODBC connection from the connection string "POSMySQL" of Web.config. The caller
        ''' closes it.
        ''' </summary>
        Public Function EstablishConnection() As OdbcConnection
            Dim objCnn As New OdbcConnection(ConfigurationManager.ConnectionStrings("POSMySQL").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function
    End Class
End Namespace
