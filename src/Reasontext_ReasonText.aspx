<%@ Page Language="C#" AutoEventWireup="false" Inherits="Reasontext_ReasonText" %>
<%-- Language is C# because Mono has no Visual Basic compiler for markup; the code-behind is Visual Basic, built into bin/. --%>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>ข้อความเหตุผล</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <h2><asp:Label ID="lblnewsManager" runat="server" Text="ตั้งค่าข้อความเหตุผล" /></h2>
        <div id="Text_SectionParam" runat="server">กลุ่มเหตุผล</div>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <asp:GridView ID="GvReasonGroup" runat="server" AutoGenerateColumns="False" DataKeyNames="ReasonGroupID" ShowHeader="False" GridLines="None">
                    <Columns>
                        <asp:TemplateField>
                            <ItemTemplate>
                                <asp:ImageButton ID="ImgSearch" runat="server" ImageUrl="~/images/menu_plus.gif" OnClick="ImgSearch_Click" />
                                <%# Eval("ReasonGroupName") %>
                                <asp:GridView ID="GvReason" runat="server" AutoGenerateColumns="False" DataKeyNames="ReasonID" ShowHeader="False" Visible="False">
                                    <Columns>
                                        <asp:TemplateField>
                                            <ItemTemplate>
                                                <asp:ImageButton ID="ImgUp" runat="server" ImageUrl='<%# Eval("ImgUp") %>' OnClick="ImgUp_Click" />
                                                <asp:ImageButton ID="ImgDown" runat="server" ImageUrl='<%# Eval("ImgDown") %>' OnClick="ImgDown_Click" />
                                                <%# Eval("ReasonText") %>
                                                <asp:LinkButton ID="LbntEdit" runat="server" Text="แก้ไข" OnClick="LbntEdit_Click" />
                                                <asp:LinkButton ID="LbntDeleted" runat="server" Text="ลบ" OnClick="LbntDeleted_Click" />
                                            </ItemTemplate>
                                        </asp:TemplateField>
                                    </Columns>
                                </asp:GridView>
                                <asp:Panel ID="PnAddReason" runat="server" Visible="False">
                                    <asp:Label ID="LblReason" runat="server" Text="เพิ่มเหตุผล" />
                                    <asp:TextBox ID="TxtReason" runat="server" />
                                    <asp:Button ID="BtnAddReason" runat="server" Text="เพิ่ม" OnClick="BtnAddReason_Click" />
                                    <asp:Button ID="BtnEditReason" runat="server" Text="บันทึก" Visible="False" OnClick="BtnEditReason_Click" />
                                    <asp:Button ID="BtnCancel" runat="server" Text="ยกเลิก" Visible="False" OnClick="BtnCancel_Click" />
                                </asp:Panel>
                            </ItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
                <asp:Label ID="LblErr" runat="server" ForeColor="Red" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
