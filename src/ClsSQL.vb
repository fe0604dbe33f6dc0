Imports System.Data.Odbc

Namespace ClsSQLForWeb
    ''' <summary>
    ''' The reason-text queries. Every function runs on the connection it is handed.
    ''' </summary>
    Public Class ClsSQL
        ''' <summary>
        ''' Chooses in SearchMaxID whether the maximum is taken over the whole table (All) or only
        ''' over the rows of one group (ReasonGroupID).
        ''' </summary>
        Public Enum SelectMax
            All
            ReasonGroupID
        End Enum

        Public Function ReasontextGroup(ByVal objCnn As OdbcConnection) As DataTable
            Return FillTable(objCnn, "SELECT ReasonGroupID, ReasonGroupName FROM reasontextgroup ORDER BY ReasonGroupID")
        End Function

        Public Function ReasontextByGroupID(ByVal objCnn As OdbcConnection, ByVal ReasonGroupID As Integer) As DataTable
            Return FillTable(objCnn, "SELECT ReasonID, ReasonGroupID, ReasonText, Ordering FROM reasontext WHERE ReasonGroupID = ? ORDER BY Ordering", ReasonGroupID)
        End Function

        Public Function CountReasonTextByGroupID(ByVal objCnn As OdbcConnection, ByVal ReasonGroupID As Integer) As Integer
            ' COUNT(*) always yields exactly one row, so Rows(0) exists even for a group with no
            ' reasons, and its Object cell is converted to Integer on return.
            Return FillTable(objCnn, "SELECT COUNT(*) FROM reasontext WHERE ReasonGroupID = ?", ReasonGroupID).Rows(0).Item(0)
        End Function

        Public Function ReasontextByID(ByVal objCnn As OdbcConnection, ByVal ReasonID As Integer) As DataTable
            Return FillTable(objCnn, "SELECT ReasonID, ReasonGroupID, ReasonText, Ordering FROM reasontext WHERE ReasonID = ?", ReasonID)
        End Function

        ''' <summary>
        ''' Returns the next free value of the column: its highest value plus one, over the whole
        ''' table for All or within the group for ReasonGroupID, and 1 where there is none yet.
        ''' </summary>
        Public Function SearchMaxID(ByVal objCnn As OdbcConnection, ByVal TableName As String, ByVal ColumnName As String, ByVal SelectBy As SelectMax, ByVal ReasonGroupID As Integer) As Integer
            ' Table and column names are joined into the SQL text because ODBC "?" markers bind
            ' values only. COALESCE turns the NULL maximum of an empty table or group into 0. So
            ' no rows gives 0 + 1 = 1, and a highest value of 203 gives 204.
            Dim strSQL As String = "SELECT COALESCE(MAX(" & ColumnName & "), 0) + 1 FROM " & TableName
            If SelectBy = SelectMax.ReasonGroupID Then
                ' Only the group case binds ReasonGroupID, to its single WHERE marker; for All the
                ' argument is ignored.
                Return FillTable(objCnn, strSQL & " WHERE ReasonGroupID = ?", ReasonGroupID).Rows(0).Item(0)
            End If
            Return FillTable(objCnn, strSQL).Rows(0).Item(0)
        End Function

        Public Function ReasontextInsert(ByVal objCnn As OdbcConnection, ByVal ReasonID As Integer, ByVal ReasonGroupID As Integer, ByVal ReasonText As String, ByVal Ordering As Integer, ByRef Err As String) As Boolean
            Return Execute(objCnn, Err, "INSERT INTO reasontext (ReasonID, ReasonGroupID, ReasonText, Ordering) VALUES (?, ?, ?, ?)", ReasonID, ReasonGroupID, ReasonText, Ordering)
        End Function

        Public Function ReasontextUpdate(ByVal objCnn As OdbcConnection, ByVal ReasonID As Integer, ByVal ReasonGroupID As Integer, ByVal ReasonText As String, ByRef Err As String) As Boolean
            ' ReasonID goes last because its marker sits in the WHERE clause, after the two SET
            ' markers. Ordering is left as it was and is changed only through UpdateOrdering.
            Return Execute(objCnn, Err, "UPDATE reasontext SET ReasonGroupID = ?, ReasonText = ? WHERE ReasonID = ?", ReasonGroupID, ReasonText, ReasonID)
        End Function

        Public Function ReasontextDelete(ByVal objCnn As OdbcConnection, ByVal ReasonID As Integer, ByRef Err As String) As Boolean
            Return Execute(objCnn, Err, "DELETE FROM reasontext WHERE ReasonID = ?", ReasonID)
        End Function

        Public Function UpdateOrdering(ByVal objCnn As OdbcConnection, ByVal Ordering As Integer, ByVal ReasonID As Integer, ByRef Err As String) As Boolean
            Return Execute(objCnn, Err, "UPDATE reasontext SET Ordering = ? WHERE ReasonID = ?", Ordering, ReasonID)
        End Function

        Private Function NewCommand(ByVal objCnn As OdbcConnection, ByVal strSQL As String, ByVal Values() As Object) As OdbcCommand
            Dim objCmd As New OdbcCommand(strSQL, objCnn)
            For Each Value As Object In Values
                ' ODBC binds parameters by position, not by name, so each one is named "?" and
                ' Values must follow the order of the markers in strSQL.
                objCmd.Parameters.AddWithValue("?", Value)
            Next
            Return objCmd
        End Function

        Private Function FillTable(ByVal objCnn As OdbcConnection, ByVal strSQL As String, ByVal ParamArray Values() As Object) As DataTable
            Dim Dt As New DataTable
            ' Disposing the command leaves the connection open for the caller, who owns it; Fill
            ' leaves an already open connection open.
            Using objCmd As OdbcCommand = NewCommand(objCnn, strSQL, Values)
                Dim objAdapter As New OdbcDataAdapter(objCmd)
                ' A query that matches nothing still yields a table with its columns and no rows.
                objAdapter.Fill(Dt)
            End Using
            Return Dt
        End Function

        ''' <summary>
        ''' Runs one statement. False, with the database's message in Err, when it fails.
        ''' </summary>
        Private Function Execute(ByVal objCnn As OdbcConnection, ByRef Err As String, ByVal strSQL As String, ByVal ParamArray Values() As Object) As Boolean
            ' Only OdbcException is turned into False; any other exception reaches the caller, and
            ' Err is left untouched on success.
            Try
                Using objCmd As OdbcCommand = NewCommand(objCnn, strSQL, Values)
                    ' The affected-row count is ignored, so an update or delete that matches no
                    ' row still returns True.
                    objCmd.ExecuteNonQuery()
                End Using
                Return True
            Catch ex As OdbcException
                Err = ex.Message
                Return False
            End Try
        End Function
    End Class
End Namespace
