<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="LabResultAlerts.aspx.vb" Inherits="LabResult_LabResultAlerts" %>

<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title></title>
</head>
    <script type="text/javascript" src="/BlurScripts/bluradmin.js?v=<%= Server.HtmlEncode(Request("reqType"))%>"></script>
    <link href="/Style/Common21.css" rel="stylesheet" type="text/css" />
    <link href="/Style/Theme/CylazaTheme.css" rel="stylesheet" type="text/css" />
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>
    <asp:UpdateProgress ID="divLoadMessage" runat="server">
        <ProgressTemplate>
            <div class="divLoadStatus">
                Processing.. Please Wait...</div>
        </ProgressTemplate>
    </asp:UpdateProgress>
    <div>
        <div id="divmessg" class="divNormalMessage" style="display: none">
        </div>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <div class="maindivstyle" style="border: none">
                    <div class="divRibbonHead">
                        <div style="float: left; padding-left: 20px;">
                            Lab Results -> Alerts
                        </div>
                        <div id="DivRightCloseButton11" runat="server">
                            <img src="../Img/whiteclose.png" alt="Close" id="btnDialogClose" style="margin-left: -3px;"
                                title="Close" />
                        </div>
                    </div>
                    <table align="left" border="0" cellpadding="0" cellspacing="0">
                        <tr>
                            <td>
                                <asp:RadioButton CssClass="rad_Common" ID="rbtnAbnormal" runat="server" GroupName="Status" />
                                <label id="txtAbnormal" for="rbtnAbnormal">
                                    Abnormal</label>
                                     <asp:RadioButton CssClass="rad_Common" ID="rbtnPanic" runat="server" GroupName="Status" />
                                <label id="txtPanic" for="rbtnPanic">
                                    Panic</label>
                                    <asp:RadioButton ID="rbtnAll" runat="server" CssClass="rad_Common" GroupName="Status" />
                                <label for="rbtnAll">
                                    All</label>&nbsp;&nbsp;&nbsp;<label for="txtFromDate">
                                        From:</label>&nbsp;<input class="Search" type="text" id="txtFromDate" runat="server" />
                                         <label for="txtToDate">
                                    To:</label>&nbsp;<input class="Search" type="text" id="txtToDate" runat="server" />
                            </td>
                          
                            <td style="padding-left:5%;">
                                <input type="button" id="btnSearch" runat="server" title="Click To Search List" value="Search [Alt+R]"
                                    class="NewButton" />
                                    <input type="button" id="btnPrint" runat="server" title="Click To Print List" value="Print [Alt+P]"
                                    class="NewButton" />
                                     <input type="button" id="btnClose" runat="server" title="Click To Close" value="Close [Alt+O]"
                                    class="NewButton" />
                            </td>
                           
                        </tr>
                    </table>
                    <div class="LGBorder" style="padding: 0px; height: 81%; margin-top: 10px;">
                        <div class="cssNoContent" id="DivNoContent" runat="server" style=" margin-top: 59px; display: block">
                            No Data Found !
                        </div>
                        <div id="DivContentList" runat="server" style="height: 100%; width: 100%;">
                            <asp:Repeater ID="RptLabAlerts" runat="server">
                                <HeaderTemplate>
                                    <table>
                                        <thead>
                                            <tr>
                                                <th>Sl No</th><th>Bill Date</th><th>Patient No</th><th>Patient Name</th>
                                                <th>Age / Gender</th><th>Bill No</th><th>Billed Procedure</th><th>Test Name</th>
                                                <th>Result</th><th>Abnormal Range</th><th>Panic Range</th><th>Entry Date</th>
                                                <th>Lab Technician</th><th class="TDSTATUS1">Status</th>
                                            </tr>
                                        </thead>
                                        <tbody>
                                </HeaderTemplate>
                                <ItemTemplate>
                                                                           <tr id="TrRow" class="trRow">
                                        <td class="btnTd">
                                                <%#Convert.ToString(Container.ItemIndex + 1, System.Globalization.CultureInfo.CurrentCulture)%>
                                                <input id="hidSlno" type="hidden" runat="server" value="<%#Convert.ToString(Container.ItemIndex + 1, System.Globalization.CultureInfo.CurrentCulture)%>" />
                                            </td>
                                        <td>
                                                <%#Convert.ToString(New GenFunction().GetDateString(Container.DataItem("BMD_DATE"), "dd/MM/yyyy"), System.Globalization.CultureInfo.CurrentCulture)%>
                                            </td>
                                        <td>
                                                <%#Convert.ToString(Container.DataItem("PT_NO"), System.Globalization.CultureInfo.CurrentCulture)%>
                                            </td>
                                        <td title="<%#Convert.ToString(Container.DataItem("PTC_NAME"), System.Globalization.CultureInfo.CurrentCulture)%>">
                                                 <span class='spnPatientName'><%#Convert.ToString(Container.DataItem("PTC_NAME"), System.Globalization.CultureInfo.CurrentCulture)%></span>
                                            </td>
                                        <td>
                                                <%#Convert.ToString(Container.DataItem("AGEGENDER"), System.Globalization.CultureInfo.CurrentCulture)%>
                                            </td>
                                        <td>
                                                <%#Convert.ToString(Container.DataItem("bm_no"), System.Globalization.CultureInfo.CurrentCulture)%>
                                            </td>
                                        <td class="TdWidth" title="<%#Convert.ToString(Container.DataItem("BilledProcedure"), System.Globalization.CultureInfo.CurrentCulture)%>">
                                                <span class='spnPatientName'><%#Convert.ToString(Container.DataItem("BilledProcedure"), System.Globalization.CultureInfo.CurrentCulture)%></span>
                                            </td>
                                        <td class="TdWidth" title="<%#Convert.ToString(Container.DataItem("TESTNAME"), System.Globalization.CultureInfo.CurrentCulture)%>">
                                                <span class='spnPatientName'><%#Convert.ToString(Container.DataItem("TESTNAME"), System.Globalization.CultureInfo.CurrentCulture)%></span>
                                            </td>
                                        <td>
                                                <%#Convert.ToString(Container.DataItem("RESULT"), System.Globalization.CultureInfo.CurrentCulture)%>
                                            </td>
                                        <td>
                                                <%#Convert.ToString(Container.DataItem("AbnormalRange"), System.Globalization.CultureInfo.CurrentCulture)%>
                                            </td>
                                        <td>
                                                <%#Convert.ToString(Container.DataItem("PanicRange"), System.Globalization.CultureInfo.CurrentCulture)%>
                                            </td>
                                        <td title="<%#Convert.ToString(New GenFunction().GetDateString(Container.DataItem("TSD_ENTDATE"), "dd/MM/yyyy hh:mm:ss tt"), System.Globalization.CultureInfo.CurrentCulture)%>">
                                                 <span class='spnPatientName'><%#Convert.ToString(New GenFunction().GetDateString(Container.DataItem("TSD_ENTDATE"), "dd/MM/yyyy hh:mm:ss tt"), System.Globalization.CultureInfo.CurrentCulture)%></span>
                                            </td>
                                        <td title="<%#Convert.ToString(Container.DataItem("LabTechnician"), System.Globalization.CultureInfo.CurrentCulture)%>">
                                                 <span class='spnPatientName'><%#Convert.ToString(Container.DataItem("LabTechnician"), System.Globalization.CultureInfo.CurrentCulture)%></span>
                                            </td>
                                        <td class="<%#Convert.ToString(If(Container.DataItem("status") & "" = "Panic", "TDSTATUS1 Panic_Style", "TDSTATUS1 Abnormal_Style"), System.Globalization.CultureInfo.CurrentCulture)%>">
                                                <%#Convert.ToString(Container.DataItem("status"), System.Globalization.CultureInfo.CurrentCulture)%>
                                            </td>
                                    </tr>
                                </ItemTemplate>
                                <FooterTemplate>
                                                                        </tbody>

                                    </table>
                                </FooterTemplate>
                            </asp:Repeater>
                            <input type="hidden" id="hdnpage" runat="server" />
                        </div>
                    </div>
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </div>
    </form>
</body>
</html>
