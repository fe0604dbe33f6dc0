' Manages reason texts grouped by reason type: GvReasonGroup lists the groups, and each group row
' holds a nested GvReason grid and a form to add, edit, delete and reorder that group's reasons.
' Each request opens objCnn in Page_Load and closes it in Page_Unload. Group buttons carry their
' group row position in TabIndex, and reason buttons carry their ReasonID, so click handlers find
' their target through sender.tabindex. Before binding GvReason, every handler stores the same
' table in Session("Dt_Reason"), because GvReason_RowDataBound reads each row's ReasonID from that
' session table by position. The reason chosen for editing waits in Session("ReasonID" & groupRow)
' until BtnEditReason_Click of that row saves it.
Imports System.Data.Odbc
Imports ClsSQLForWeb
Imports ClsSQLForWeb.ClsSQL
Imports POSMySQL
Imports POSMySQL.POSControl
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState

Partial Class Reasontext_ReasonText
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Replaced in each Page_Load by the connection from EstablishConnection and closed in
    ''' Page_Unload, so every handler in a request shares one connection.
    ''' </summary>
    Dim objCnn As New OdbcConnection
    Dim getCnn As New CDBUtil
    Dim getInfo As New ClsSQL
    ''' <summary>
    ''' i is the loop counter for ReasontextGroup, SearchReasonByGroupID and the reason loops in
    ''' ImgUp_Click and ImgDown_Click. Index is a row counter that starts at 0 on each new page
    ''' instance and is advanced by both RowDataBound handlers.
    ''' </summary>
    Dim i, Index As Integer
    ''' <summary>
    ''' Output of SearchText: a fixed display label, or an empty string when the group name is not
    ''' one it knows.
    ''' </summary>
    Dim strText As String = ""

    ''' <summary>
    ''' The group grid is bound only on the first request; on postbacks its rows, and the TabIndex
    ''' values set when it was bound, come back from view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objCnn = getCnn.EstablishConnection
        If Not IsPostBack Then
            ReasontextGroup()
        End If
    End Sub

    ''' <summary>
    ''' Copies each group's id and name into a new two-column table and binds it to GvReasonGroup,
    ''' replacing known English group names with fixed labels.
    ''' </summary>
    Sub ReasontextGroup()
        Dim Dt_Rtxtgroup As DataTable = getInfo.ReasontextGroup(objCnn)
        Dim DTemp As New DataTable
        Dim DRow As DataRow
        DTemp.Columns.Clear()
        DTemp.Columns.Add("ReasonGroupID", Type.GetType("System.Int32"))
        DTemp.Columns.Add("ReasonGroupName", Type.GetType("System.String"))

        For i = 0 To Dt_Rtxtgroup.Rows.Count - 1
            DRow = DTemp.NewRow
            DRow.Item(0) = Dt_Rtxtgroup.Rows(i).Item("ReasonGroupID")
            ' For example, a group stored as "Reprint Bill" gets its fixed label, while a group
            ' named "Discount" leaves strText empty and is shown under its stored name.
            SearchText(Dt_Rtxtgroup.Rows(i).Item("ReasonGroupName"))
            If strText = "" Then
                DRow.Item(1) = Dt_Rtxtgroup.Rows(i).Item("ReasonGroupName")
            Else
                DRow.Item(1) = strText
            End If
            DTemp.Rows.Add(DRow)
        Next
        ' Handlers later read GvReasonGroup.DataKeys(row).Value as the group id passed to the
        ' reason queries.
        GvReasonGroup.DataSource = DTemp
        GvReasonGroup.DataBind()
    End Sub

    ''' <summary>
    ''' Matches the exact stored text of eight group names; any other value, including a different
    ''' case or spacing, clears strText.
    ''' </summary>
    Sub SearchText(ByVal ReasonGroupName As String)
        Select Case ReasonGroupName
            Case "Void Transaction"
                strText = "ยกเลิกใบเสร็จ"
            Case "Void/ Delete Order"
                strText = "ยกเลิกรายการ"
            Case "Reprint Bill"
                strText = "พิมพ์ใบเสร็จซ้ำ"
            Case "Reprint Order"
                strText = "พิมพ์รายการซ้ำ"
            Case "Change Table"
                strText = "เปลี่ยนโต๊ะ"
            Case "Combine Table"
                strText = "รวมโต๊ะ"
            Case "Move Order"
                strText = "ย้ายรายการ"
            Case "Manual Open Cash Drawer"
                strText = "เปิดลิ้นชัก"
            Case Else
                strText = ""
        End Select
    End Sub

    ''' <summary>
    ''' Builds the table bound to GvReason for one group, with ReasonID, ReasonGroupID, ReasonText
    ''' and Ordering copied as strings plus the up and down image paths for each row. When the group
    ''' has no reasons, the raw query result is returned instead, and callers check only its row
    ''' count.
    ''' </summary>
    Public Function SearchReasonByGroupID(ByVal ReasonGroupID As Integer) As DataTable
        Dim DRow As DataRow
        Dim DTemp As New DataTable
        DTemp.Columns.Clear()
        DTemp.Columns.Add("ReasonID", Type.GetType("System.String"))
        DTemp.Columns.Add("ReasonGroupID", Type.GetType("System.String"))
        DTemp.Columns.Add("ReasonText", Type.GetType("System.String"))
        DTemp.Columns.Add("Ordering", Type.GetType("System.String"))
        DTemp.Columns.Add("ImgUp", Type.GetType("System.String"))
        DTemp.Columns.Add("ImgDown", Type.GetType("System.String"))
        Dim Dt_Rtxt As DataTable = getInfo.ReasontextByGroupID(objCnn, ReasonGroupID)
        If Dt_Rtxt.Rows.Count > 0 Then
            ' A count of 1 means a single reason, which can move neither up nor down, so both
            ' images become spacers.
            Dim CountRtxt As Integer = getInfo.CountReasonTextByGroupID(objCnn, ReasonGroupID)
            If CountRtxt = 1 Then
                For i = 0 To Dt_Rtxt.Rows.Count - 1
                    DRow = DTemp.NewRow
                    DRow.Item(0) = Dt_Rtxt.Rows(i).Item("ReasonID")
                    DRow.Item(1) = Dt_Rtxt.Rows(i).Item("ReasonGroupID")
                    DRow.Item(2) = Dt_Rtxt.Rows(i).Item("ReasonText")
                    DRow.Item(3) = Dt_Rtxt.Rows(i).Item("Ordering")
                    DRow.Item(4) = "~/images/spacer.gif"
                    DRow.Item(5) = "~/images/spacer.gif"
                    DTemp.Rows.Add(DRow)
                Next
            Else
                For i = 0 To Dt_Rtxt.Rows.Count - 1
                    DRow = DTemp.NewRow
                    DRow.Item(0) = Dt_Rtxt.Rows(i).Item("ReasonID")
                    DRow.Item(1) = Dt_Rtxt.Rows(i).Item("ReasonGroupID")
                    DRow.Item(2) = Dt_Rtxt.Rows(i).Item("ReasonText")
                    DRow.Item(3) = Dt_Rtxt.Rows(i).Item("Ordering")
                    ' With three reasons, row 0 gets a spacer and a down arrow, row 1 gets both
                    ' arrows, and row 2 gets an up arrow and a spacer. Case 0 is tested first, so
                    ' the top row never shows an up arrow.
                    Select Case i
                        Case 0
                            DRow.Item(4) = "~/images/spacer.gif"
                            DRow.Item(5) = "~/images/arrow_down_green.gif"
                        Case Dt_Rtxt.Rows.Count - 1
                            DRow.Item(4) = "~/images/arrow_up_blue.gif"
                            DRow.Item(5) = "~/images/spacer.gif"
                        Case Else
                            DRow.Item(4) = "~/images/arrow_up_blue.gif"
                            DRow.Item(5) = "~/images/arrow_down_green.gif"
                    End Select
                    DTemp.Rows.Add(DRow)
                Next
            End If
            Return DTemp
        End If
        Return Dt_Rtxt
    End Function

    ''' <summary>
    ''' Writes the group row's position into CommandArgument and TabIndex of its search, add, edit
    ''' and cancel buttons. Because the grid is bound only on first load, Index gives 0, 1, 2 in
    ''' binding order, and the handlers use it as the row to look up in GvReasonGroup.Rows and
    ''' DataKeys.
    ''' </summary>
    Protected Sub GvReasonGroup_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GvReasonGroup.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim ImageSearchGrid As ImageButton = CType(e.Row.Cells(0).FindControl("ImgSearch"), ImageButton)
            Dim BtnAddGrid As Button = CType(e.Row.Cells(0).FindControl("BtnAddReason"), Button)
            Dim BtnEditGrid As Button = CType(e.Row.Cells(0).FindControl("BtnEditReason"), Button)
            Dim BtnCancelGrid As Button = CType(e.Row.Cells(0).FindControl("BtnCancel"), Button)
            ImageSearchGrid.CommandArgument = Index.ToString
            ImageSearchGrid.TabIndex = Index
            BtnAddGrid.CommandArgument = Index.ToString
            BtnAddGrid.TabIndex = Index
            BtnEditGrid.CommandArgument = Index.ToString
            BtnEditGrid.TabIndex = Index
            BtnCancelGrid.CommandArgument = Index.ToString
            BtnCancelGrid.TabIndex = Index
            Index += 1
        End If
    End Sub

    ''' <summary>
    ''' Expands or collapses the group's reasons by toggling the search image between the plus and
    ''' minus icons, and always resets the group's form to add mode first.
    ''' </summary>
    Protected Sub ImgSearch_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim ImgSearchGrid As ImageButton = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("ImgSearch"), ImageButton)
        Dim GvReason As GridView = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("GvReason"), GridView)
        Dim PnAddReason As Panel = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("PnAddReason"), Panel)
        Dim TxtReason As TextBox = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("TxtReason"), TextBox)
        Dim LblReason As Label = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("LblReason"), Label)
        Dim BtnEditReason As Button = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("BtnEditReason"), Button)
        Dim BtnCancel As Button = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("BtnCancel"), Button)
        Dim BtnAddReason As Button = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("BtnAddReason"), Button)

        TxtReason.Text = ""
        LblReason.Text = "เพิ่มเหตุผล"
        BtnEditReason.Visible = False
        BtnCancel.Visible = False
        BtnAddReason.Visible = True

        If ImgSearchGrid.ImageUrl = "~/images/menu_plus.gif" Then
            ' The reasons are queried only when the nested grid is still empty. Later expansions
            ' only show the rows already held in the grid's view state.
            If GvReason.Rows.Count = 0 Then
                Dim Dt_GV As New DataTable
                Dt_GV = SearchReasonByGroupID(GvReasonGroup.DataKeys(sender.tabindex).Value)
                If Dt_GV.Rows.Count > 0 Then
                    ' Stored before DataBind because GvReason_RowDataBound reads ReasonIDs from
                    ' this session table.
                    Session("Dt_Reason") = Dt_GV
                    GvReason.DataSource = Dt_GV
                    ' Attached here so that this binding runs GvReason_RowDataBound, which gives
                    ' each reason button its ReasonID.
                    AddHandler GvReason.RowDataBound, AddressOf GvReason_RowDataBound
                    GvReason.DataBind()
                    ImgSearchGrid.ImageUrl = "~/images/menu_minus.gif"
                    GvReason.Visible = True
                    PnAddReason.Visible = True
                Else
                    ImgSearchGrid.ImageUrl = "~/images/menu_minus.gif"
                    ' With no reasons, an empty grid is bound so the panel can still be opened to
                    ' add the group's first reason.
                    GvReason.DataSource = Nothing
                    GvReason.DataBind()
                    GvReason.Visible = True
                    PnAddReason.Visible = True
                End If
            Else
                ImgSearchGrid.ImageUrl = "~/images/menu_minus.gif"
                GvReason.Visible = True
                PnAddReason.Visible = True
            End If
        ElseIf ImgSearchGrid.ImageUrl = "~/images/menu_minus.gif" Then
            GvReason.Visible = False
            PnAddReason.Visible = False
            ImgSearchGrid.ImageUrl = "~/images/menu_plus.gif"
        End If
    End Sub

    ''' <summary>
    ''' Inserts a new reason into the clicked group. On success it reloads the group's grid and
    ''' clears the text box; on failure, or on any exception, it shows the message in LblErr.
    ''' </summary>
    Protected Sub BtnAddReason_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim TxtReason As TextBox = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("TxtReason"), TextBox)
        Dim GvReason As GridView = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("GvReason"), GridView)
        Dim Err As String = ""
        Try
            If TxtReason.Text = "" Then
                ' An empty text only registers a client alert and writes nothing to the database.
                ScriptManager.RegisterStartupScript(Page, GetType(String), "Test", "<script>alert('กรุณากรอก ข้อความ');</script>", False)
            Else
                ' The value SearchMaxID returns for ReasonID over the whole table and the value it
                ' returns for Ordering within this group are passed to ReasontextInsert as the new
                ' row's id and ordering.
                Dim MaxReasonID As Integer = getInfo.SearchMaxID(objCnn, "reasontext", "ReasonID", SelectMax.All, 0)
                Dim MaxOrdering As Integer = getInfo.SearchMaxID(objCnn, "reasontext", "Ordering", SelectMax.ReasonGroupID, GvReasonGroup.DataKeys(sender.tabindex).Value)
                If getInfo.ReasontextInsert(objCnn, MaxReasonID, GvReasonGroup.DataKeys(sender.tabindex).Value, TxtReason.Text, MaxOrdering, Err) = True Then
                    Dim Dt_GV As New DataTable
                    Dt_GV = SearchReasonByGroupID(GvReasonGroup.DataKeys(sender.tabindex).Value)

                    Session("Dt_Reason") = Dt_GV

                    GvReason.DataSource = Dt_GV
                    AddHandler GvReason.RowDataBound, AddressOf GvReason_RowDataBound
                    GvReason.DataBind()
                    TxtReason.Text = ""
                Else
                    LblErr.Text = Err
                End If
            End If
        Catch ex As Exception
            LblErr.Text = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Gives the delete, edit, up and down buttons of each reason row the ReasonID of the matching
    ''' row in Session("Dt_Reason"). This depends on Index being 0 when the binding starts and on
    ''' the session table having the same rows in the same order as the data being bound.
    ''' </summary>
    Protected Sub GvReason_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim LbntDeleted As LinkButton = CType(e.Row.Cells(0).FindControl("LbntDeleted"), LinkButton)
            Dim LbntEdit As LinkButton = CType(e.Row.Cells(0).FindControl("LbntEdit"), LinkButton)
            Dim ImgUp As ImageButton = CType(e.Row.Cells(0).FindControl("ImgUp"), ImageButton)
            Dim ImgDown As ImageButton = CType(e.Row.Cells(0).FindControl("ImgDown"), ImageButton)

            Dim dt As DataTable = CType(Session("Dt_Reason"), DataTable)

            LbntDeleted.CommandArgument = dt.Rows(Index).Item("ReasonID")
            ' TabIndex is a Short, so this conversion holds only for ReasonID values up to 32767.
            LbntDeleted.TabIndex = dt.Rows(Index).Item("ReasonID")
            LbntEdit.CommandArgument = dt.Rows(Index).Item("ReasonID")
            LbntEdit.TabIndex = dt.Rows(Index).Item("ReasonID")
            ImgUp.CommandArgument = dt.Rows(Index).Item("ReasonID")
            ImgUp.TabIndex = dt.Rows(Index).Item("ReasonID")
            ImgDown.CommandArgument = dt.Rows(Index).Item("ReasonID")
            ImgDown.TabIndex = dt.Rows(Index).Item("ReasonID")

            Index += 1
        End If
    End Sub

    ''' <summary>
    ''' Deletes the reason whose ReasonID the clicked link carries, then reloads that group's nested
    ''' grid.
    ''' </summary>
    Protected Sub LbntDeleted_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ReasonID As Integer = sender.tabindex
            Dim Err As String = ""
            Dim Dt_Reason As New DataTable
            ' Read before the delete, because the reason's group id is needed afterwards to find
            ' and refresh its group row.
            Dt_Reason = getInfo.ReasontextByID(objCnn, ReasonID)
            If getInfo.ReasontextDelete(objCnn, ReasonID, Err) = False Then
                LblErr.Text = Err
            Else
                Dim indexGroup As Integer = 0
                For i As Integer = 0 To GvReasonGroup.Rows.Count - 1
                    ' Matches the group row by comparing the key as text. If no row matches,
                    ' indexGroup stays 0 and the first group's grid is refreshed.
                    If GvReasonGroup.DataKeys(i).Value.ToString = Dt_Reason.Rows(0).Item("ReasonGroupID") Then
                        indexGroup = i
                        Exit For
                    End If
                Next

                Dim ImgSearchGrid As ImageButton = CType(GvReasonGroup.Rows(indexGroup).FindControl("ImgSearch"), ImageButton)
                Dim GvReason As GridView = CType(GvReasonGroup.Rows(indexGroup).FindControl("GvReason"), GridView)
                Dim Dt_GV As New DataTable
                Dt_GV = SearchReasonByGroupID(Dt_Reason.Rows(0).Item("ReasonGroupID"))
                If Dt_GV.Rows.Count > 0 Then
                    Session("Dt_Reason") = Dt_GV
                    GvReason.DataSource = Dt_GV
                    AddHandler GvReason.RowDataBound, AddressOf GvReason_RowDataBound
                    GvReason.DataBind()
                    GvReason.Visible = True
                Else
                    ' When the last reason of a group is deleted, an empty grid is bound and
                    ' Session("Dt_Reason") keeps its previous table.
                    GvReason.DataSource = Nothing
                    GvReason.DataBind()
                    GvReason.Visible = True
                End If
            End If
        Catch ex As Exception
            LblErr.Text = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Closes the connection opened in Page_Load once the request ends.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Switches the reason's group form into edit mode: it fills the text box with the current
    ''' text, shows the save and cancel buttons and hides the add button. Nothing is written until
    ''' BtnEditReason_Click runs.
    ''' </summary>
    Protected Sub LbntEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ReasonID As Integer = sender.tabindex
            Dim Err As String = ""
            Dim Dt_Reason As New DataTable
            Dt_Reason = getInfo.ReasontextByID(objCnn, ReasonID)

            Dim indexGroup As Integer = 0
            For i As Integer = 0 To GvReasonGroup.Rows.Count - 1
                ' Uses the same text comparison as LbntDeleted_Click, falling back to row 0 when
                ' no group matches.
                If GvReasonGroup.DataKeys(i).Value.ToString = Dt_Reason.Rows(0).Item("ReasonGroupID") Then
                    indexGroup = i
                    Exit For
                End If
            Next
            Dim ImgSearchGrid As ImageButton = CType(GvReasonGroup.Rows(indexGroup).FindControl("ImgSearch"), ImageButton)
            Dim GvReason As GridView = CType(GvReasonGroup.Rows(indexGroup).FindControl("GvReason"), GridView)
            Dim TxtReason As TextBox = CType(GvReasonGroup.Rows(indexGroup).FindControl("TxtReason"), TextBox)
            Dim LblReason As Label = CType(GvReasonGroup.Rows(indexGroup).FindControl("LblReason"), Label)
            Dim BtnEditReason As Button = CType(GvReasonGroup.Rows(indexGroup).FindControl("BtnEditReason"), Button)
            Dim BtnCancel As Button = CType(GvReasonGroup.Rows(indexGroup).FindControl("BtnCancel"), Button)
            Dim BtnAddReason As Button = CType(GvReasonGroup.Rows(indexGroup).FindControl("BtnAddReason"), Button)

            LblReason.Text = "แก้ไขเหตุผล"
            ' The reason being edited is held in the session, under its group's row, until
            ' BtnEditReason_Click of that row runs. Choosing Edit again in the same group replaces it.
            Session("ReasonID" & indexGroup) = Dt_Reason.Rows(0).Item("ReasonID")
            TxtReason.Text = Dt_Reason.Rows(0).Item("ReasonText")
            BtnEditReason.Visible = True
            BtnCancel.Visible = True
            BtnAddReason.Visible = False
        Catch ex As Exception
            LblErr.Text = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Saves the edited text for the reason held in this group's session key, then reloads the grid
    ''' and returns the form to add mode. The group id passed to ReasontextUpdate comes from the row
    ''' the button belongs to.
    ''' </summary>
    Protected Sub BtnEditReason_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim TxtReason As TextBox = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("TxtReason"), TextBox)
        Dim GvReason As GridView = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("GvReason"), GridView)
        Dim ImageSearchGrid As ImageButton = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("ImgSearch"), ImageButton)
        Dim LblReason As Label = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("LblReason"), Label)
        Dim BtnEditReason As Button = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("BtnEditReason"), Button)
        Dim BtnCancel As Button = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("BtnCancel"), Button)
        Dim BtnAddReason As Button = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("BtnAddReason"), Button)

        Dim Err As String = ""
        ' Session values are Object, so this conversion fails if no Edit was chosen in this
        ' group in this session.
        Dim ReasonID As Integer = Session("ReasonID" & sender.tabindex)

        ' An empty text only raises the client alert and leaves the form in edit mode.
        If TxtReason.Text = "" Then
            ScriptManager.RegisterStartupScript(Page, GetType(String), "Test", "<script>alert('กรุณากรอก ข้อความ');</script>", False)
        Else
            If getInfo.ReasontextUpdate(objCnn, ReasonID, GvReasonGroup.DataKeys(sender.tabindex).Value, TxtReason.Text, Err) = True Then
                Dim Dt_GV As New DataTable
                Dt_GV = SearchReasonByGroupID(GvReasonGroup.DataKeys(sender.tabindex).Value)
                Session("Dt_Reason") = Dt_GV
                GvReason.DataSource = Dt_GV
                AddHandler GvReason.RowDataBound, AddressOf GvReason_RowDataBound
                GvReason.DataBind()
                TxtReason.Text = ""
                LblReason.Text = "เพิ่มเหตุผล"
                BtnEditReason.Visible = False
                BtnCancel.Visible = False
                BtnAddReason.Visible = True
            Else
                LblErr.Text = Err
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the form to add mode without writing anything. The session key from LbntEdit_Click
    ''' is left in place.
    ''' </summary>
    Protected Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim TxtReason As TextBox = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("TxtReason"), TextBox)
        Dim LblReason As Label = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("LblReason"), Label)
        Dim BtnEditReason As Button = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("BtnEditReason"), Button)
        Dim BtnCancel As Button = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("BtnCancel"), Button)
        Dim BtnAddReason As Button = CType(GvReasonGroup.Rows(sender.tabindex).FindControl("BtnAddReason"), Button)

        TxtReason.Text = ""
        LblReason.Text = "เพิ่มเหตุผล"
        BtnEditReason.Visible = False
        BtnCancel.Visible = False
        BtnAddReason.Visible = True
    End Sub

    ''' <summary>
    ''' Moves a reason up by swapping its Ordering with that of the reason displayed just above it
    ''' in GvReason. For example, if this reason has Ordering 5 and the row above has 3, this one
    ''' gets 3 and the other gets 5.
    ''' </summary>
    Protected Sub ImgUp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            Dim ReasonID As Integer = sender.tabindex
            Dim Dt_Reason As New DataTable
            Dt_Reason = getInfo.ReasontextByID(objCnn, ReasonID)
            Dim OrderingOld As Integer = Dt_Reason.Rows(0).Item("Ordering")

            Dim indexGroup As Integer = 0
            For i As Integer = 0 To GvReasonGroup.Rows.Count - 1
                ' Finds the group row whose nested grid shows this reason, falling back to row 0
                ' when no group key matches.
                If GvReasonGroup.DataKeys(i).Value.ToString = Dt_Reason.Rows(0).Item("ReasonGroupID") Then
                    indexGroup = i
                    Exit For
                End If
            Next
            Dim GvReason As GridView = CType(GvReasonGroup.Rows(indexGroup).FindControl("GvReason"), GridView)


            Dim indexReason As Integer = 0
            For i = 0 To GvReason.Rows.Count - 1
                ' The position is taken from GvReason's data keys, so the neighbour is the row
                ' above on screen, not a value derived from Ordering.
                If GvReason.DataKeys(i).Value.ToString = Dt_Reason.Rows(0).Item("ReasonID") Then
                    indexReason = i
                    Exit For
                End If
            Next

            ' For the first displayed row this index is -1, DataKeys throws, and the Catch shows
            ' the exception in LblErr. The first row shows a spacer rather than an up arrow.
            Dim BeforeReasonID As Integer = GvReason.DataKeys(indexReason - 1).Value


            Dim Dt_ReasonBefore As New DataTable
            Dt_ReasonBefore = getInfo.ReasontextByID(objCnn, BeforeReasonID)
            Dim OrderingBefore As Integer = Dt_ReasonBefore.Rows(0).Item("Ordering")

            Dim Err As String = ""
            ' The swap is two separate updates. If the second fails, the first one stays applied
            ' and only the error is shown.
            If getInfo.UpdateOrdering(objCnn, OrderingBefore, ReasonID, Err) = False Then
                LblErr.Text = Err
            Else
                If getInfo.UpdateOrdering(objCnn, OrderingOld, BeforeReasonID, Err) = False Then
                    LblErr.Text = Err
                Else
                    ' Reloaded from the database so the grid shows the new order, with the arrows
                    ' recomputed by SearchReasonByGroupID.
                    Dim Dt_Reason_GV As DataTable = SearchReasonByGroupID(Dt_Reason.Rows(0).Item("ReasonGroupID"))
                    Session("Dt_Reason") = Dt_Reason_GV
                    GvReason.DataSource = Dt_Reason_GV
                    AddHandler GvReason.RowDataBound, AddressOf GvReason_RowDataBound
                    GvReason.DataBind()
                End If
            End If
        Catch ex As Exception
            LblErr.Text = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors ImgUp_Click with the reason displayed just below. For example, Ordering 3 here and 5
    ''' below become 5 here and 3 below.
    ''' </summary>
    Protected Sub ImgDown_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            Dim ReasonID As Integer = sender.tabindex
            Dim Dt_Reason As New DataTable
            Dt_Reason = getInfo.ReasontextByID(objCnn, ReasonID)
            Dim OrderingOld As Integer = Dt_Reason.Rows(0).Item("Ordering")

            Dim indexGroup As Integer = 0
            For i As Integer = 0 To GvReasonGroup.Rows.Count - 1
                If GvReasonGroup.DataKeys(i).Value.ToString = Dt_Reason.Rows(0).Item("ReasonGroupID") Then
                    indexGroup = i
                    Exit For
                End If
            Next
            Dim GvReason As GridView = CType(GvReasonGroup.Rows(indexGroup).FindControl("GvReason"), GridView)

            Dim indexReason As Integer = 0
            For i = 0 To GvReason.Rows.Count - 1
                If GvReason.DataKeys(i).Value.ToString = Dt_Reason.Rows(0).Item("ReasonID") Then
                    indexReason = i
                    Exit For
                End If
            Next

            ' For the last displayed row this index is one past the end, DataKeys throws, and the
            ' Catch shows the exception. The last row shows a spacer rather than a down arrow.
            Dim AfterReasonID As Integer = GvReason.DataKeys(indexReason + 1).Value

            Dim Dt_ReasonAfter As New DataTable
            Dt_ReasonAfter = getInfo.ReasontextByID(objCnn, AfterReasonID)
            Dim OrderingAfter As Integer = Dt_ReasonAfter.Rows(0).Item("Ordering")

            Dim Err As String = ""
            ' As in ImgUp_Click, the two updates are independent, so a failure in the second
            ' leaves only the first change saved.
            If getInfo.UpdateOrdering(objCnn, OrderingAfter, ReasonID, Err) = False Then
                LblErr.Text = Err
            Else
                If getInfo.UpdateOrdering(objCnn, OrderingOld, AfterReasonID, Err) = False Then
                    LblErr.Text = Err
                Else
                    ' After both updates succeed, the grid is rebound from fresh data, and
                    ' Session("Dt_Reason") is set first for GvReason_RowDataBound.
                    Dim Dt_Reason_GV As DataTable = SearchReasonByGroupID(Dt_Reason.Rows(0).Item("ReasonGroupID"))
                    Session("Dt_Reason") = Dt_Reason_GV
                    GvReason.DataSource = Dt_Reason_GV
                    AddHandler GvReason.RowDataBound, AddressOf GvReason_RowDataBound
                    GvReason.DataBind()
                End If
            End If
        Catch ex As Exception
            LblErr.Text = ex.ToString
        End Try
    End Sub
End Class
