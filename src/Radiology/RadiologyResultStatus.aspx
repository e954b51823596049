<%@ Page Language="VB" MasterPageFile="~/Radiology/RadiologyMaster.master"
    AutoEventWireup="false" CodeBehind="RadiologyResultStatus.aspx.vb" Inherits="Radiology_RadiologyResultStatus" %>

<asp:Content ID="Content1" ContentPlaceHolderID="head" runat="Server">
    <script src="js/RadiologyResultstatus.js" type="text/javascript"></script>
    <script type="text/javascript">
        var menuFromRadiology = "<%= Request("MenuFrom")%>";
        var HideImpression = "<%= Request("HideImpression")%>";
        $(function () {
            $('#MainContent_txtPtNo').attr('onblur', 'GetNumber(this,10);');         
            $(document).keypress(function (e) {
                if (e.ctrlKey == 1) {
                    $('#modal').remove();
                    var EdiredReports = $('.btnResult.NewButton.clsVerified').size();
                    if (e.which == 105) {
                        if ($('.btnResult.NewButton.clsVerified:last').length > 0) {
                            var Image = $($('.btnResult.NewButton.clsVerified')[EdiredReports - 1]);
                            sessionStorage.setItem('OpenSearchedPatient', 'RadiologyResultStatus');
                            if (isNaN(parseInt(Image.attr('data-ptno')))) {
                                sessionStorage.setItem("BackValue", 'PT_NO' + "," + Image.attr('data-ptno')
                                + "," + 'PD_CODE' + "," + Image.attr('data-pdcode'));
                                scrollValue = '';
                                location.href = "patientdetail?From=RAD&MenuFrom=" + menuFromRadiology;
                                return;
                            }
                            sessionStorage.setItem("BackValue", 'PT_NO' + "," + Image.attr('data-ptno')
                            + "," + 'PD_CODE' + "," + Image.attr('data-pdcode'));
                            sessionStorage.setItem('BackValue', 'PT_NO' + "," + Image.attr('data-ptno'));
                            scrollValue = '';
                            location.href = "patientdetail?From=RAD&PTNO=" + Image.attr('data-ptno') + "&PDCODE=" + Image.attr('data-pdcode') + "&AGE=" + Image.text() + "&MenuFrom=" + menuFromRadiology;
                            sessionStorage.setItem("MenuFrom", menuFromRadiology);
                        }
                        else {
                            alert('No edited Dates');
                        }
                    }

                }
            });
        });
        var DoCode = <%= Request("DoCode")%>;
    </script>
    <style>
        .RowLegend {
            font-family: 'Segoe UI' !important;
            font-size: 9px !important;
            font-style: normal !important;
            border: 0 !important;
            margin-top: -16px !important;
            margin-left: 0px !important;
            margin-right: 3px !important;
            float: none !important;
        }
    </style>
</asp:Content>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="Server">
    
   
         <asp:UpdateProgress ID="divLoadMessage" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus" style="top:28px">
                    Processing.. Please Wait...</div>
            </ProgressTemplate>
        </asp:UpdateProgress>
    
     <input type="hidden" id="hdnPageAutoRefresh" runat="server" />
     <div id="SummaryDiv" style="width: 100%; padding: 2px !important;box-sizing:border-box;margin-top:0px">
        <asp:UpdatePanel ID="UpdParameter" runat="server">
            <ContentTemplate>
                <div style="width:100%">
                        <table id="TabDetailsForRadiologyList" style="width: 100%;padding: 7px;margin-top:-3px;background-color: #26B99A;">
                            <tr>
                            <td>Patient</td>
                            <td>
                                <input type="text" autofocus="" maxlength="10" class="Search" id="txtPtNo" runat="server" onblur="GetNumber(this,10);" style="width:70%;" />
                            </td>
                            <td>
                                 <label for="txtFrom">  From   </lable>
                            </td>
                            
                            <td><input class="Search" type="text" readonly="" style="width: 70%;  " id="txtFromDate" runat="server" /></td>
                            <td>
                                 <label for="txtToDate">  To </lable>
                            </td>
                            
                            <td >
                                <input class="Search" type="text" readonly="" style="width: 70%;" id="txtToDate" runat="server" />
                            </td>
                            <td>
                                <select class="Search" id="cmbSearch" runat="server" style="width:84.5%;">
                                    <option selected="selected" value="AW">Anywhere</option>
                                    <option value="ED">End</option>
                                    <option value="EX">Exact</option>
                                    <option value="ST">Start</option>
                                </select>
                                
                            </td>
                            <td>
                                BillNo
                            </td>
                            <td>
                                <input class="Search" type="text" style="width: 70%;" onblur="GetBIllNumber(this);" onkeypress="return NumbersOnly(event);" id="txtBillNo" runat="server" maxlength="6" />   
                            </td>
                            <td>
                                Patient Name
                            </td>
                            <td>
                                <input class="Search" style="width: 70%;" type="text" id="txtPtName" runat="server" />
                            </td>
                             <td>
                                Referring Dr
                            </td>
                            <td>
                                <input class="Search" style="width:70%;" type="text" id="txtRefDr" runat="server" />
                                <input type="hidden" id="hdnRefDr" runat="server" />
                            </td>
                            <td>
                                Result Status
                            </td>
                            <td>
                                <select id="cmdStatus" runat="server" class="Search" style="width:40%;">
                                    <option selected="selected" value="ALL">Select</option>
                                    <option value="O">Ordered</option>
                                    <option value="E">Entered</option>
                                    <option value="V">Provisional</option>
                                    <option value="C">Verified</option>
                                    <option value="P">Printed</option>
                                </select>
                                  <label style="margin-right:4px;">Tags</label><input type="text" id="txtTagSearch" runat="server" style="width:33%;" />
                            </td>
                            <td>Mobile</td>
                            <td>
                            <input class="Search" style="width:70%;" type="text" id="txtMobile" runat="server" />
                            </td>
                            <td>
                                Procedure Group
                            </td>
                            <td>
                                <input class="Search" style="width:70%;" type="text" id="txtProGroup" runat="server" />
                                <input type="hidden" id="hdnProGroup" runat="server" />
                            </td>
                            <td>
                                Test
                            </td>
                            <td>
                                <input class="Search" style="width:70%;" type="text" id="txtTest" runat="server" />
                                <input type="hidden" id="hdnTest" runat="server" />
                            </td>
                            <td> Assigned Dr
                            </td>
                            <td>
                                <input class="Search" style="width:82%;" type="text" id="txtAssignedDr" runat="server" />     
                                <input type="hidden" id="hdnAssihnedDr" runat="server" />
                            </td>
                             <td>
                                 Order No
                            </td><td>
                                <input class="Search HidOrder" style="width:70%;" type="text" id="txtOrderNo" runat="server" onkeypress="return NumbersOnly(event);" />
                                 <input class="Search ClsAddr" style="width:70%;" type="text" id="txtPtAddress" runat="server" />
                            </td> 
                             <td>
                                Category
                            </td>
                            <td>
                                <input class="Search" style="width:70%;" type="text" id="txtCategory" runat="server" autocomplete="off" />
                                <input type="hidden" id="hdncatcode" runat="server" />
                            </td>
                            <td>
                                Keyword
                            </td>
                            <td>
                                <input class="Search" style="width:70%;" type="text" id="txtKeyword" runat="server" />                                
                            </td>
                            <td>Priority</td>
                            <td>
                                <select id="cmbPriorityFilter" runat="server" class="Search" style="width:30%;">
                                    <option selected="selected" value="">Select</option>
                                    <option value="L">Low</option>
                                    <option value="H">High</option>
                                </select>                          
                            
                                 <input type="button" id="btnSearch" runat="server" style=" margin-top: 1px;
                                    margin-left: 0px; margin-bottom: 1px;" title="Click To Search List" value="Search [Alt+R]" class="NewButton" accesskey="r" />
                               
                                <input type="button" id="btnClear" runat="server" style="width:87px
                                   " value="Clear [Alt+C]" class="NewButton" accesskey="c" />
                            </td>
                            <td>
                                <input type="checkbox" id="chkAssigned" runat="server" checked="checked" style="margin-right: 5px; vertical-align: middle;" /><label for="ContentPlaceHolder1_chkAssigned" style="font-weight: bold;cursor:pointer" >My Assignment</label>
                        <input type="checkbox" id="chkUnAssigned" runat="server" checked="checked" style="margin-right: 5px; vertical-align: middle;" /><label for="ContentPlaceHolder1_chkUnAssigned" style="font-weight: bold;cursor:pointer" >UnAssigned</label>
                        </td>
                        </tr>
                        </table> 
                  
                        <asp:Repeater ID="RptBillDetails" runat="server">
                            <HeaderTemplate>
                            <table style="width: 100%;">
                                <tr>
                                    <th style="width:3%;">#</th>
                                    <th style="width:4%;" class="chkptno">Patient No</th>
                                    <th style="width:9%;" class="chkpatname">Patient Name</th>
                                    <th style="width:1%;" class='HidOrder'>Order No</th>
                                    <th style="width:4%;" class="chkBillno">Bill No</th>
                                    <th style="width:5%;" class="chkBilldate">Bill Date</th>
                                    <th style="width:4%;" class="chkGender">Gender</th>
                                    <th style="width:4%;" class="chkAge">Age</th>
                                    <th style="width:4%;" class='clsHideRow'>Type</th>
                                    <th style="width:12%;" class="chkProcedure">Procedure</th>
                                    <th style="width:5%;" class="chkPriority">Priority</th>
                                    <th style="width:7%;" class="chimagestatus">Image Status</th>
                                    <th style="width:5%;" class="chkReportstatus">Report Status</th>
                                    <th style="width:9%;" class="chkAction">Action</th>
                                    <th style="width:10%;" class="chkAssignedto">Assigned To</th>
                                    <th style="width:10%;" class="chkReferringdr">Referring Dr</th>
                                    <th style="width:6%;" class="chkResultdate">Result Date</th>
                                    <th style="width:2%;" class="chkTags">Tags</th>
                                    <th style="width:1%;" class='clsHideRow'>Verified</th>
                                    <th style="width:1%;" class='clsHideRow'>Printed</th>
                                    <th style="width:1%;" class='clsHideRow'>Delivered</th>
                                    <th style="width:1%;" class='clsHideRow'>Entered</th>
                                    <th style="width:1%;" class='clsHideRow'>Delivered To</th>
                                    <th style="width:1%;" class='clsHideRow'>Delivery Time</th>
                                </tr>
                            </HeaderTemplate>
                            <ItemTemplate>
                            <tr>
                                <td style="text-align:right;width:3%;">
                                <input type="checkbox" id="chkSelectItem" runat="server" class="chkSelectItem" data-pdcode='<%# Container.DataItem("pd_code") %>'
                                    data-bmno='<%# Container.DataItem("bm_no") %>' data-bmcslno='<%# Container.DataItem("bmc_slno") %>'
                                    data-ptno='<%# Container.DataItem("PT_NO") %>' data-orderno='<%# Container.DataItem("bdc_radorderno") %>'
                                    data-scanno='<%# Container.DataItem("scan_no") %>' data-bmccnt='<%# Container.DataItem("bmc_cnt") %>'
                                    data-prodesc='<%# Container.DataItem("PRODESC") %>' data-clinicinfo='<%# Container.DataItem("Remarks") %>'
                                    data-techinstns='<%# Container.DataItem("TECHINSTNS") %>' data-blockuser='<%# Container.DataItem("BlockUser") %>'
                                    style='<%# IIf(Container.DataItem("scan_enterd") = "Y", "margin-right:3px;display:none;", "margin-right:3px;") %>' />
                                    <%# Container.ItemIndex + 1 %>
                                    <input id="hidSlno" type="hidden" runat="server" value='<%# Container.ItemIndex + 1 %>' />
                                </td>
                                <td style="width:4%;" class="chkptno">
                                    <%# Container.DataItem("PT_NO") %>
                                    <input id="hidPtno" type="hidden" runat="server" value='<%# Container.DataItem("PT_NO") %>' />
                                </td>
                                <td title="<%# Container.DataItem("PTC_NAME") %>" style="white-space:normal;width:9%;" class="chkpatname">                                   
                                    
                                    <%# Container.DataItem("PTC_NAME") %>
                                </td>
                                <td class='HidOrder' style="width:1%;">
                                    <%# Container.DataItem("BDC_RADORDERNO") %>
                                </td>
                                <td style="width:4%;" class="chkBillno">
                                    <%# Container.DataItem("bm_no") %>
                                </td>
                                <td style="width:5%;" class="chkBilldate">
                                    <%# CDate(Container.DataItem("bmd_date")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) %>
                                </td>
                                <td style="width:4%;" class="chkGender">
                                    <%# Container.DataItem("PTC_SEX") %>
                                </td>
                                <td style="width:4%;" class="chkAge">
                                    <%# Container.DataItem("age") %>
                                </td>
                                <td style="width:4%;" class='clsHideRow'>
                                    <%# Container.DataItem("bmc_cacr") %>
                                </td>
                                <td class="clsRadProclist chkProcedure"  title="<%# Container.DataItem("pdc_desc") %>" style="white-space:normal !important;width:12%;" >
                                    
                                    <%# Container.DataItem("pdc_desc") %>
                                </td>
                                <td style="width:5%;" class="chkPriority">
                                    <%# IIf(Container.DataItem("BMC_PRIORITY").ToString() = "H", "<div class='RowLegend' title='High Priority' style='padding-left:2px;padding-right:2px;color:white;min-width:30px;width:30px;background-color: red;font-weight:bold;'>High</div>", IIf(Container.DataItem("BMC_PRIORITY").ToString() = "L", "<div class='RowLegend' title='Low Priority' style='padding-left:2px;padding-right:2px;min-width:30px;width:30px;'>Low</div>", "")) %>
                                </td>
                                <td style="width:7%;" class="chimagestatus">
                                <div id="divPacs" runat="server" style="float:left;width: 28px;"></div>
                                   <%# IIf(Container.DataItem("BMC_STUDYSTATUS") = "R", "<div class='clsImageReady ' title='Image Ready' style='padding: 1px; width: 36px;float: left; margin-top: 5px; border: 1px solid gray;'>Ready</div>", "") %>
                                 </td>
                                <td  class="chkReportstatus" style="width:5%;" data-pdcode='<%# Container.DataItem("pd_code") %>' data-bmno='<%# Container.DataItem("bm_no") %>'
                                            data-bmcslno='<%# Container.DataItem("bmc_slno") %>' data-ptno='<%# Container.DataItem("PT_NO") %>'
                                            data-orderno='<%# Container.DataItem("bdc_radorderno") %>' data-scanno='<%# Container.DataItem("scan_no") %>'
                                            data-bmccnt='<%# Container.DataItem("bmc_cnt") %>' data-prodesc='<%# Container.DataItem("PRODESC") %>'
                                            data-clinicinfo='<%# Container.DataItem("Remarks") %>' data-techinstns='<%# Container.DataItem("TECHINSTNS") %>'
                                            data-blockuser='<%# Container.DataItem("BlockUser") %>' >

                                    
                                    <%# IIf(Container.DataItem("scan_checked") = "Y", "<div class='clsVerified btnResult RowLegend' title='Verified'>Verified</div>", IIf(Container.DataItem("scan_checked") = "P", "<div class='clsProvisional btnResult RowLegend' title='Provisional'>Provisional</div>", IIf(Container.DataItem("scan_enterd") = "Y", "<div class='clsEntered btnResult RowLegend' title='Entered'>Entered</div>", IIf(Container.DataItem("bdc_radaccepted") = "Y" Or Container.DataItem("BMC_STUDYSTATUS") = "R" Or Container.DataItem("BMC_STUDYSTATUS") = "N", "<div class='clsOrdered btnResult RowLegend' title='Ordered'>Ordered</div>", "<div class='clsPending RowLegend' title='Pending'>Pending</div>")))) %>
                                     
                                </td>
                                <td  class="chkAction" style="width:9%;" data-pdcode='<%# Container.DataItem("pd_code") %>' data-bmno='<%# Container.DataItem("bm_no") %>'
                                            data-bmcslno='<%# Container.DataItem("bmc_slno") %>' data-ptno='<%# Container.DataItem("PT_NO") %>'
                                            data-orderno='<%# Container.DataItem("bdc_radorderno") %>' data-scanno='<%# Container.DataItem("scan_no") %>'
                                            data-bmccnt='<%# Container.DataItem("bmc_cnt") %>' data-prodesc='<%# Container.DataItem("PRODESC") %>'
                                            data-clinicinfo='<%# Container.DataItem("Remarks") %>' data-techinstns='<%# Container.DataItem("TECHINSTNS") %>'
                                            data-blockuser='<%# Container.DataItem("BlockUser") %>'>
                                   
                                   <img id="btnAssign" src="../img/CrossVisit.png" class="NewButton btnAssign"  title="Assign Radiologist"   data-bmcslno='<%# Container.DataItem("bmc_slno") %>' 
                                        data-bmccnt='<%# Container.DataItem("bmc_cnt") %>' data-pdcode='<%# Container.DataItem("pd_code") %>'  data-desc='<%# Container.DataItem("pdc_desc") %>' data-bmno='<%# Container.DataItem("bm_no") %>'
                                        style='<%# IIf(Container.DataItem("scan_checked").ToString() = "Y", "display:none;", "style='margin-top: -16px;padding: 3px;'") %>' />
                                        <%# IIf(Container.DataItem("scan_checked") = "Y" And Container.DataItem("SCAN_CHECKUSCODE").ToString() = Container.DataItem("LoginUser").ToString() And Container.DataItem("BlockUser").ToString() = "", "<img  src='../img/Edit.png' style='padding: 1px;margin-top: -16px;' class='btnResult NewButton' title='Verified Report' /><img  src='../img/PreHistory.png' style='padding: 3px;' class='btnVersion NewButton clsVerified' title='Edited Version' />", IIf(Container.DataItem("scan_checked") = "Y", "<img  src='../img/view.png' style='padding: 1px;' class='btnResult NewButton clsVerified' title='View Report' /><img  src='../img/PreHistory.png' style='padding: 3px;' class='btnVersion NewButton clsVerified' title='Edited Version' />", IIf(Container.DataItem("BlockUser").ToString() <> "", "<img  src='img/OpenResult.png' style='padding: 3px !important;' class='btnResult NewButton ' title='Report in Progress' />", IIf(Container.DataItem("scan_checked") = "P", "<img  src='../img/Edit.png' style='padding: 1px;margin-top: -16px;' class='btnResult NewButton' title='Draft Report' /><img  src='../img/Priority01.png' style='padding: 3px;width:16px;' class='btnPriority NewButton clsVerified' title='Set Priority' /><img  src='../img/PreHistory.png' style='padding: 3px;' class='btnVersion NewButton clsVerified' title='Edited Version' />", IIf(Container.DataItem("scan_enterd") = "Y", "<img  src='../img/Edit.png' style='padding: 1px;margin-top: -16px;' class='btnResult NewButton' title='Draft Report' /><img  src='../img/Priority01.png' style='padding: 3px;width:16px;' class='btnPriority NewButton clsVerified' title='Set Priority' /><img  src='../img/PreHistory.png' style='padding: 3px;' class='btnVersion NewButton clsVerified' title='Edited Version' />", IIf(Container.DataItem("bdc_radaccepted") = "Y" Or Container.DataItem("BMC_STUDYSTATUS") = "R" Or Container.DataItem("BMC_STUDYSTATUS") = "N", "<img  src='../img/Edit.png' style='padding: 1px;margin-top: -16px;' class='btnResult NewButton' title='Enter Report' /><img  src='../img/Priority01.png' style='padding: 3px;width:16px;' class='btnPriority NewButton clsVerified' title='Set Priority' />", "<img  src='../img/NoImage16.png' class='' title='Draft Report' />")))))) %>
                                     <img src='../img/TreatmentSum.png' id="btnTrSummary" alt="Treatment Summary" class='NewButton btnTrSummary'
                                         title='Treatment Summary' data-ptno='<%# Container.DataItem("PT_NO") %>' 
                                         style="margin-top: 0px; margin-right: 1px; display: inline; padding: 1px;" />
                                                                            
                                </td>
                                <td class="chkAssignedto" style="white-space:normal;word-break:break-word;width:10%;">
                                    <%# Container.DataItem("AssignedDr").ToString() %>
                                </td>
                                <td class="chkReferringdr" style="white-space:normal;word-break:break-word;width:10%;">
                                    <%# Container.DataItem("referDr") %>
                                </td>
                                <td class="chkResultdate" style="width:6%;"><%# CheckNull(Container.DataItem("scan_entdate"), "Y"c) %></td>
                                <td class="chkTags" style="width:2%;" >
                                    <img  src='../img/AddMaster.png' style='padding: 1px;margin-top: -16px;' class='NewButton clsTags' title='Tags' data-pdcode='<%# Container.DataItem("pd_code") %>' data-bmno='<%# Container.DataItem("bm_no") %>'
                                    data-bmcslno='<%# Container.DataItem("bmc_slno") %>' data-ptno='<%# Container.DataItem("PT_NO") %>'
                                    data-scanno='<%# Container.DataItem("scan_no") %>'
                                    data-bmccnt='<%# Container.DataItem("bmc_cnt") %>' data-prodesc='<%# Container.DataItem("pdc_desc") %> ' /></td>
                                <td style="width:1%;" class='clsHideRow'>
                                    <%# IIf(Container.DataItem("scan_checked") = "Y", "<div class='clsVerified'></div>", "") %>
                                </td>
                                <td style="width:1%;" class='clsHideRow'>
                                    <%# IIf(Container.DataItem("scan_printed") = "Y", "<img alt='Printed' src='../img/checkmark.png' />", "--") %>
                                </td>
                                <td style="width:1%;" class='clsHideRow'>
                                    <%# IIf(Container.DataItem("SRC_DELIVERED") = "Y", "<img alt='Delivered' src='../img/checkmark.png' />", "--") %>
                                </td>
                                <td style="width:1%;" class='clsHideRow'>
                                    <%# IIf(Container.DataItem("SRC_REPSTATUS") = "R", "<img alt='Entered' src='../img/checkmark.png' />", "--") %>
                                </td>
                                <td style="width:1%;" class='clsHideRow'>
                                    <%# CheckNull(Container.DataItem("DELIVEREDTO"), "N"c) %>
                                </td>
                                <td style="width:1%;" class='clsHideRow'>
                                    <%# CheckNull(Container.DataItem("DELIVERYTIME"), "Y"c) %>
                                </td>                                
                            </tr>
                        </ItemTemplate>
                            <FooterTemplate>
                            </table>
                        </FooterTemplate>
                        </asp:Repeater>
                  
                </div>
                <input type="hidden" id="hidOrderViewStatus" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </div>
     <div id="divRadiologist" runat="server" style="width: 100%; padding: 3px !important;overflow:hidden;display:none;
            box-sizing: border-box; height: 60%;">
        </div>
        <div id="divPriority" runat="server" style="width: 100%; padding: 3px !important;overflow:hidden;display:none;
            box-sizing: border-box; height: 60%;">
            <div style="padding:10px;">
            <label>Priority</label>
            <select id="cmbPriority" runat="server" class="Search" style="width:40%;">
                <option selected="selected" value="">Select</option>
                <option value="L">Low</option>
                <option value="H">High</option>
            </select>
            </div>
        </div>
        <div id="divTags" runat="server" style="width: 100%; padding: 3px !important;overflow:hidden;display:none;
            box-sizing: border-box; height: 60%;">
            <div id="divTagList"></div>
        </div>
        <div id="divConfirmationOpen" runat="server" title="ConfirmationTemplate" style="width: 20%;
            text-align: left; padding-top: 3%; padding-bottom: 2%; font-size: 12px; font-weight: bold;
            display: none;"> 
        </div>
        <div id="divEditedDates" runat="server" style="box-sizing: border-box; width: 30%;
                float: left; background-color: rgb(255, 255, 255); z-index: 1000; color: black;
                padding: 5px; max-height: 90vh; height: 86vh; border: 1px solid #dedede; overflow-y: auto;">
            </div>
            <div style="width: 100%">
                
            </div>
            </div>
</asp:Content>
