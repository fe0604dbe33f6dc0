Imports Xunit

''' <summary>
''' The page's jobs, driven over HTTP on the served page with tests/data.sql loaded. Each test opens
''' the page in a session of its own and works on a group of its own.
''' </summary>
Public Class PageTests
    ''' <summary>
    ''' The alert script the page must emit when add or save is posted with empty text; it is
    ''' matched as a plain substring of the returned HTML.
    ''' </summary>
    Private Const Alert As String = "alert('กรุณากรอก ข้อความ')"
    ''' <summary>
    ''' A spacer stands in place of an arrow that has no move: the first reason has no up arrow and
    ''' the last has no down arrow.
    ''' </summary>
    Private Const Spacer As String = "images/spacer.gif"
    Private Const Up As String = "images/arrow_up_blue.gif"
    Private Const Down As String = "images/arrow_down_green.gif"

    Private Shared Function Opened(ByVal GroupID As Integer) As Browser
        Dim Page As New Browser
        Page.ClickImage("ImgSearch", GroupID - 1)
        Return Page
    End Function

    <Fact>
    Public Sub OpenListsEveryGroupKnownNamesInThai()
        Dim Html As String = New Browser().Html
        For Each Shown In {"ยกเลิกใบเสร็จ", "ยกเลิกรายการ", "พิมพ์ใบเสร็จซ้ำ", "พิมพ์รายการซ้ำ", "เปลี่ยนโต๊ะ", "รวมโต๊ะ", "ย้ายรายการ", "เปิดลิ้นชัก", "Expand Test", "Empty Text Test"}
            Assert.Contains(Shown, Html)
        Next
        Assert.DoesNotContain("Void Transaction", Html)
    End Sub

    <Fact>
    Public Sub ExpandShowsReasonsInOrderWithArrowsCollapseHidesThem()
        Dim Page As Browser = Opened(9)
        ' The order follows each reason's Ordering rather than its ID, which is why 202 comes
        ' before 201.
        Assert.Equal({202, 201, 203}, Page.Listed)
        Assert.Equal({Spacer, Down}, Page.Arrows(202))
        Assert.Equal({Up, Down}, Page.Arrows(201))
        Assert.Equal({Up, Spacer}, Page.Arrows(203))
        Assert.Contains("$TxtReason", Page.Html)
        Page.ClickImage("ImgSearch", 9 - 1)
        Assert.Empty(Page.Listed)
        Assert.DoesNotContain("$TxtReason", Page.Html)
    End Sub

    <Fact>
    Public Sub OneReasonHasNoArrowsAnEmptyGroupOnlyTheForm()
        Dim Page As Browser = Opened(14)
        ' A lone reason is both first and last, so both of its arrows are spacers.
        Assert.Equal({Spacer, Spacer}, Page.Arrows(701))
        Page = Opened(15)
        Assert.Empty(Page.Listed)
        Assert.Contains("$TxtReason", Page.Html)
    End Sub

    <Fact>
    Public Sub AddedReasonComesLastWithTheNextFreeID()
        Dim Page As Browser = Opened(10)
        Page.ClickButton("BtnAddReason", 10, "เพิ่มใหม่")
        ' The new ID is read from the page because it depends on the highest ReasonID in the whole
        ' table. A maximum taken only within the group would give 303.
        Dim Added As Integer = Page.Listed.Last
        Assert.Equal({301, 302, Added}, Page.Listed)
        Assert.True(Added > 900, "ReasonID " & Added & " is not above the table's highest")
        ' A fresh session reloads from the database, so this proves the text was stored and not
        ' only shown.
        Assert.Contains("เพิ่มใหม่", Opened(10).Html)
    End Sub

    <Fact>
    Public Sub EditSavesAndCancelStoresNothing()
        Dim Page As Browser = Opened(11)
        Page.ClickLink("LbntEdit", 402)
        Assert.Contains(">แก้ไขเหตุผล<", Page.Html)
        Assert.Contains("value=""Edit other""", Page.Html)
        Page.ClickButton("BtnCancel", 11, "Edit cancelled")
        Assert.Contains(">เพิ่มเหตุผล<", Page.Html)
        Assert.DoesNotContain("$BtnEditReason", Page.Html)
        Page.ClickLink("LbntEdit", 401)
        Assert.Contains("$BtnCancel", Page.Html)
        Assert.DoesNotContain("$BtnAddReason", Page.Html)
        Page.ClickImage("ImgSearch", 17 - 1)
        Page.ClickLink("LbntEdit", 403)
        Page.ClickButton("BtnEditReason", 11, "Edit new")
        Assert.Contains(">เพิ่มเหตุผล<", Page.Html)
        Assert.Contains("$BtnAddReason", Page.Html)
        Dim Stored As String = Opened(11).Html
        Assert.Contains("Edit new", Stored)
        Assert.Contains("Edit other", Stored)
        Assert.DoesNotContain("Edit old", Stored)
        Assert.DoesNotContain("Edit cancelled", Stored)
        Assert.Contains("Edit second group", Opened(17).Html)
    End Sub

    <Fact>
    Public Sub DeletedReasonIsGone()
        Dim Page As Browser = Opened(12)
        Page.ClickLink("LbntDeleted", 501)
        Assert.Equal({502}, Page.Listed)
        Assert.Equal({502}, Opened(12).Listed)
    End Sub

    <Fact>
    Public Sub MoveSwapsWithTheNeighbour()
        Dim Page As Browser = Opened(13)
        ' Moving 601 down swaps it with 602; moving 603 up then swaps it with 601, giving 602,
        ' 603, 601.
        Page.ClickImage("ImgDown", 601)
        Assert.Equal({602, 601, 603}, Page.Listed)
        Page.ClickImage("ImgUp", 603)
        Assert.Equal({602, 603, 601}, Page.Listed)
        Assert.Equal({602, 603, 601}, Opened(13).Listed)
    End Sub

    <Fact>
    Public Sub EmptyTextOnAddAndSaveAlertsAndChangesNothing()
        Dim Page As Browser = Opened(16)
        ' ClickButton posts an empty string into the group's TxtReason.
        Page.ClickButton("BtnAddReason", 16, "")
        Assert.Contains(Alert, Page.Html)
        Page.ClickLink("LbntEdit", 801)
        Page.ClickButton("BtnEditReason", 16, "")
        Assert.Contains(Alert, Page.Html)
        Dim Stored As Browser = Opened(16)
        ' Reopening confirms that neither empty post added a row or overwrote 801's text.
        Assert.Equal({801}, Stored.Listed)
        Assert.Contains("Empty text one", Stored.Html)
    End Sub
End Class
