<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="NSMedicineAccept.aspx.vb"
    Inherits="NS_NSMedicineAccept" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title>Medicine Acceptance</title>
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" />
    <script type="text/javascript" src="../jqueryui/js/jquery-1.9.0.js"></script>
    <script type="text/javascript" src="../jqueryui/js/jquery-ui-1.10.0.custom.js"></script>   
    <script type="text/javascript">
        function ShowError(type, message) {
            $(function () {
                $('#divErrorMessage').text(message).dialog({ title: type, modal: true, buttons: { OK: function () { $(this).dialog('close'); } } });
            });
        }
        function DispMedbillDetl(bmcslno) {
            $.ajax({ type: 'POST', url: 'NSMedicineAccept.aspx/DispMedbillDetl', contentType: 'application/json; charset=utf-8', dataType: 'json',
                data: JSON.stringify({ paramData: { bmcslno: bmcslno } }),
                success: function (result) { $(function () { $('#divMedDetl').html(result.d); }); }
            });
        }
        $(document).on('click', '#tblmedAcc tbody tr', function () {
            $(this).addClass('selectedCell').siblings().removeClass('selectedCell');
            DispMedbillDetl($(this).find("input[id*='hidBmcslno']").val());
        });
        $(document).on('click', '#btClose', function () { window.close(); });
    </script>
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <style type="text/css">
        .RWNew { background-color: #E6E6FA; box-shadow: 3px 3px 2px #A9A9A9; } 
    </style>
    <link href="../CSS/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="form1" runat="server">
   <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>
    <asp:UpdateProgress runat="server" ID="updateProgress1">
            <ProgressTemplate>
            <div class="divLoadStatus" style="top: 40px">
                Working...Please Wait...</div>
        </ProgressTemplate>
        </asp:UpdateProgress>
   
         <div id="divErrorMessage">
        </div>
             
        <asp:UpdatePanel ID="UpdatePanel2" runat="server">
            <ContentTemplate>
                <div id="div1" style="box-sizing: border-box; width: 100%;" class="LGBorder LGShadow">
                <div style="box-sizing: border-box; width: 100%; height: 30px; margin-top: 5px;
                    text-align: left; margin-left: 0px; border-width: 0px; margin-bottom: 5px;">
                    <table cellpadding="0" cellspacing="0" class="tbl" style="width: 98%">
                        <tr>
                            <td>
                                <label id="Label2" runat="server" style="font-weight: bold; margin-left: 10px;">
                                    Patient ID
                                </label>
                            </td>
                            <td style="width:15%;" nowrap="nowrap" class="style1">                                          
                                <input name="txtPatientID" type="text" id="txtPatientID" runat="server" maxlength="10"
                                style="width: 66%;margin-left:6px" placeholder="Patient ID" autocomplete="off"/>
                            </td>
                            <td>
                                <label id="lbldate" runat="server" style="font-weight: bold; margin-left: 10px;">
                                From Date
                                </label>
                            </td>
                            <td style="width:20%">
                                <input name="txtReqFrom" type="text" id="txtReqFrom" runat="server" maxlength="10"
                                placeholder="dd/mm/yyyy" style="margin-top: 3px; width: 150px;" />
                            </td>
                            <td>
                                <label id="Label1" runat="server" style="font-weight: bold; margin-left: 20px;">
                                    To Date
                                </label>
                            </td>
                            <td  style="width:20%">
                                <input name="txtReqTo" type="text" id="txtReqTo" runat="server" maxlength="10"
                                    placeholder="dd/mm/yyyy" style="margin-top: 3px; width: 150px;" />
                            </td>
                            <td>
                                <asp:Button ID="btnShow" runat="server" CssClass="NewButton" Text="Show [Alt+R]"
                                    Style="margin-top:0px; margin-left: 45px;
                                width: 90px; margin-bottom: 2px;" 
                                    UseSubmitBehavior="false" AccessKey="r"  />
                            </td>
                        </tr>

                       
                    </table>

                     <asp:UpdatePanel ID="UpdatePanel" runat="server">
                     <ContentTemplate>

            <div id="divMedAccept" style="box-sizing:border-box;width:100%" >
                <div id="divbillmst" style="box-sizing:border-box;width:100%" class="LGBorder LGShadow">
                  <asp:Repeater ID="RptMedAccept" runat="server" Visible="true">
                  <HeaderTemplate>
                            <table id='tblmedAcc' class='CommonTable' width='100%' border='0' cellspacing='0' cellpadding='4'>
                            <thead><tr><th>Sl#</th><th>Bill No</th><th>Bill Date</th><th>Pharmacy</th><th>Requested On</th><th>Patient ID</th><th>Patient Name</th><th>Select</th></tr></thead>
                            <tbody>
                        </HeaderTemplate>
                        <ItemTemplate>
                            <tr class='RwData'>
                                <td id='thsl' class='tblRwIndx'>
                                    <%#Convert.ToString(Container.ItemIndex + 1, System.Globalization.CultureInfo.CurrentCulture)%>
                                </td>
                                <td>
                                    <%#Convert.ToString(Container.DataItem("BM_NO"), System.Globalization.CultureInfo.CurrentCulture)%>
                                </td>
                                <td>
                                    <%#Format(Container.DataItem("BMD_DATE"), "dd/MM/yyyy")%>
                                </td>
                                <td style="white-space:normal">
                                    <%#Convert.ToString(Container.DataItem("PHC_NAME"), System.Globalization.CultureInfo.CurrentCulture)%>
                                </td>
                                 <td>
                                    <%#Format(Container.DataItem("DRD_DATE"), "dd/MM/yyyy hh:mm:ss tt")%>
                                </td>
                                
                                <td>
                                    <%#Convert.ToString(Container.DataItem("pt_no"), System.Globalization.CultureInfo.CurrentCulture)%>
                                </td>
                                <td>
                                    <%#Convert.ToString(Container.DataItem("HOC_PTNAME"), System.Globalization.CultureInfo.CurrentCulture)%>
                                </td>
                                <td style="padding-left:15px">
                                   <input type="checkbox" id="chkConfirm" runat="server" />
                                </td>
                                
                                <td style='display: none;'>
                                    <input type="hidden" id="hidDrslno" runat="server" value='<%#Convert.ToString(Container.DataItem("DR_SLNO"), System.Globalization.CultureInfo.CurrentCulture)%>' />
                                    <input type="hidden" id="hidBmcslno" runat="server" value='<%#Convert.ToString(Container.DataItem("BMC_SLNO"), System.Globalization.CultureInfo.CurrentCulture)%>' />
                            </tr>
                        </ItemTemplate>
                        <FooterTemplate>
                            </tbody> </table>
                        </FooterTemplate>
                  </asp:Repeater>                     
                </div>
                <div id="divMedDetl"></div>

               
                    <asp:Button ID="btSave" AccessKey="S" runat="server" Text="Save[Alt + S]" CssClass="NewButton"
                    Style="margin-right: 4px;
                    width:100px;height:30px" UseSubmitBehavior="false"/>
                <input type="button" id="btClose" class="NewButton" accesskey="O" value="Close[Alt + O]" style="margin-right: 40px;width:100px;height:30px"/>
            </div>
             </ContentTemplate>
            <Triggers>
                <asp:AsyncPostBackTrigger ControlID="btSave" EventName="Click" />
            </Triggers>
            </asp:UpdatePanel>
                 </div>
              </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
