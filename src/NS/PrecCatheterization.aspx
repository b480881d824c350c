<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="PrecCatheterization.aspx.vb" Inherits="NS_PrecCatheterization" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title></title>
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../css/NSStyle.css" rel="stylesheet" type="text/css" />
            <script src="../Js/util.js" type="text/javascript"></script>
            <script src="../Js/PtEduEdu.js" type="text/javascript"></script>
            <script src="../Js/moment.min.js" type="text/javascript"></script>
            <script src="../Js/StockIndentRaise.js" type="text/javascript"></script>
            <script src="../Js/jquery.datetimepicker.js" type="text/javascript"></script>
            <script src="../Js/NS/PrecCatheterization.js" type="text/javascript"></script>
    <link href="../CSS/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
                var ptno = '<%= Request("Pt_No") %>';
                var ipno = '<%= Request("IpNo") %>';
    </script>
</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>

          <asp:UpdateProgress ID="divLoadMessage" runat="server">
                <ProgressTemplate>
            <div class="divLoadStatus" style="margin-top:40px;">
                Processing.. Please Wait...</div>
        </ProgressTemplate>
            </asp:UpdateProgress>
    <div>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
            <div id="main" style="text-align: left;">
                <div id="divPatInfo" class="divPatInfo" >
                    <div id="divPatInfoTable" style="float: left; width: 500px;font-weight:bold;">                        
                        <table style="display: inline-flex; width: 100%;">
                            <tr>
                                <td>
                                    Patient ID
                                </td>
                                <td>
                                <div ID="Div_Patient_ID" runat="server" style="font-weight:bold;"></div>
                            </td>
                            <td>
                                Patient Name
                            </td>
                            <td>
                                <div ID="Div_Patient_Name" runat="server" style="font-weight:bold;">
                               </div>
                            </td>
                            <td>
                                    Ip #
                            </td>
                            <td>
                                  <div ID="Div_IP_Number" runat="server" style="font-weight:bold;">
                                </div>
                            </td>
                                
                            </tr>
                <tr>
                     <td>
                                    Nursing Station
                                </td>
                                <td>
                                    <div ID="Div_Nursing_Station" runat="server" style="font-weight:bold;">
                    </div>
                </td>
                            <td>
                                   Height
                  
                            </td>
                            <td>
                                  <div ID="Div_Height" runat="server" style="font-weight:bold;">
                    </div>
                            </td>
                            <td>
                                  Weight
                   
                            </td>
                            <td>
                                 <div ID="Div_Weight" runat="server" style="font-weight:bold;">
                              </div>
                            </td>
                            </tr>
                            <tr>
                              <td>
                                      Room Type 
                   
                            </td>
                            <td>
                                 <div ID="Div_Room_Type" runat="server" style="font-weight:bold;"></div>
                            </td>
                            <td>
                                  Room 
                   
                            </td>
                            <td>
                                 <div ID="Div_Room" runat="server" style="font-weight:bold;"></div>
                            </td>
                            <td>
                                 Bed
                  
                            </td>
                            <td>
                                  <div ID="Div_Bed_Number" runat="server" style="font-weight:bold;"></div>
                            </td>
                            </tr>
                            </table>
                            </div>
            </div>
              <h2 id="h2PcCLA" runat="server" style="text-align: center; font-size: large;">
                    Pre-Cath Investigation Check List-Adult
                </h2>
                <asp:Repeater runat="server" ID="RptProcData"  >
                 <HeaderTemplate>
                        <table style="width: 100%; float: left;">
                            <tr style="background-color: #F7F7F7;">
                                <td style="width: 5%;">
                                    Sl.No
                                </td>
                                <td style="width: 45%;">
                                    Action
        </td>
                                <td style="width: 40%;">
                                    Result
                                </td>
                                <td style="width: 10%;">
                                    Done
                                </td>
                        </tr>
                    </HeaderTemplate>
                    <ItemTemplate>
                        <tr style="background-color: #F7F7F7;">
                            <td style="width: 5%;">
                                <asp:Label ID="lblSlno" runat="server" Text='<%# Container.DataItem("Slno") %>'></asp:Label>
                            </td>
                            <td style="width: 45%;">
                                <asp:Label ID="LblTest" runat="server" Text='<%# Container.DataItem("TestDet") %>'></asp:Label>
                                <input type="hidden" id="hidPdCodeValues" runat="server" value='<%# Container.DataItem("GroupPdCode") %>' />
                            </td>
                            <td style="width: 40%;">
                                <asp:Label ID="LblValue" runat="server" Text='<%# Container.DataItem("TestVal") %>'></asp:Label>
                                <input type="hidden" id="hidPdcode" runat="server" value='<%# Container.DataItem("PD_CODE") %>' />
                            </td>
                            <td style="width: 10%;">
                                <input type="checkbox" id="chkSelted" runat="server" checked='<%# IIf(Container.DataItem("CheckStat") = "N", "false", "true") %>' />
                            </td>
                        </tr>
                    </ItemTemplate>
                 <FooterTemplate>
                        </table>
                    </FooterTemplate>
                </asp:Repeater>
 
                <input type="hidden" id="hdnMode" runat="server" />
                    <input type="hidden" id="hdnPinSlno" runat="server" value="" />
                    <input type="hidden" id="hdnEntryDate" runat="server" value="" />
                <h2 id="h2PCCI" runat="server" style="text-align: center; font-size: large;">
                    Pre-Cardiac Catheterization Instructions
                </h2>
                <asp:PlaceHolder ID="PlhPrecathinstr" runat="server"></asp:PlaceHolder>
           

                <asp:Repeater runat="server" ID="RptPrevData" >
                 <HeaderTemplate>
                        <table style="width: 100%; float: left;">
                            <tr style="background-color: #F7F7F7;">
                                <td>
                                    Sl.No
                                </td>
                                 <td>
                                     Req Date
                        </td>
                                <td>
                                    Patient Id
                                </td>
                                <td>
                                    IP No
                                </td>
                                <td>
                                    Modify
                        </td>
                        </tr>
                    </HeaderTemplate>
                    <ItemTemplate>
                        <tr style="background-color: #F7F7F7;">
                            <td>
                                <asp:Label ID="lblslno" runat="server" Text='<%# Container.DataItem("SL_N0") %>'></asp:Label>
                                <input type="hidden" id="hdnEntryDate" runat="server" value='<%# Container.DataItem("ENTRYDATE") %>' />
                            </td>
                            <td>
                                <asp:Label runat="server" ID="lblreqno" style="display:none;" Text='<%# Container.DataItem("ReqNo") %>' ></asp:Label>
                                  <asp:Label ID="lblReqDate" runat="server" Text='<%# Container.DataItem("ENTRYDATE") %>' >
                                    data-currbed='<%# Container.DataItem("PT_NO") %>'></asp:Label>
                            </td>
                            <td>
                                <asp:Label ID="LblPtNo" runat="server" Text='<%# Container.DataItem("PT_NO") %>'></asp:Label>
                            </td>
                            <td>
                                <asp:Label ID="LblIPNo" runat="server" Text='<%# Container.DataItem("IP_No") %>'></asp:Label>
                            </td>
                            <td>
                                <asp:ImageButton ID="imgEdit" Style="padding: 0px" Class="NewButton" ImageUrl="../Img/Edit.png"
                                    ToolTip="Edit Row" CommandName="EditRow" CommandArgument='<%# Container.DataItem("ReqNo") %>'
                                    runat="server" />
                            </td>
                        </tr>
                    </ItemTemplate>
                 <FooterTemplate>
                        </table>
                    </FooterTemplate>
                </asp:Repeater>
                <table>
                    <tr>
                        <td>
                             <asp:Button ID="BtnViewPrevious" Text="View Previous" class="NewButton" Style=" height: 30px; width: 100px;"
                                runat="server" />
                            </td>
                            <td>
                                      
                    <asp:Button ID="btSave" Text="Save[Alt+S]" AccessKey="S" class="NewButton" Style="height: 30px; width: 100px;"
                        runat="server" />
                            </td>
                            <td>
                                    <asp:Button ID="btnPreview" Text="Preview" class="NewButton" Style="
                        height: 30px; width: 100px;" runat="server" />
                         </td>
                    </tr>
                </table>
            
            </div>
            </ContentTemplate>
        </asp:UpdatePanel>

    </div>
     <div id="divErrorMessage" style="position:fixed;top:50%;left:50%;">
        </div>
    </form>
</body>
</html>
