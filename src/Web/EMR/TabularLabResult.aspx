<%@ page language="VB" autoeventwireup="false" inherits="EMR_TabularLabResult, App" %>
<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html>
<head><title>


</title>

    <link href="../StyleSheet.css" rel="stylesheet" type="text/css" />

    <link href="../css/bootstrap.min.css" rel="stylesheet" type="text/css" />

    <script src="../Scripts/jquery-1.8.0.min.js" type="text/javascript"></script>

     <script src="../Startup/GlobalUtility.js" type="text/javascript"></script>

    <script src="../Scripts/jquery-1.5.1.min.js" type="text/javascript"></script>

    <script src="../Scripts/MainMenu.js" type="text/javascript"></script>

    <script src="../Scripts/DateValidation.js" type="text/javascript"></script>

    <script src="../Scripts/json2.js" type="text/javascript"></script>

    <link href="../Styles/pager.css" rel="stylesheet" type="text/css" />

    <script type="text/javascript" src="../Startup/common.js"></script>

    <script type="text/javascript" src="../Scripts/ModalPopupsAlert.js"></script>

    <script type="text/javascript" src="../Scripts/Dropdown.js"></script>

    <script type="text/javascript" src="../Scripts/Barcode.js"></script>

    <script src="../Scripts/Xml.js" type="text/javascript"></script>

    <link href="../Styles/Style.css" rel="stylesheet" type="text/css" />

    <link href="../Scripts/jquery-ui.min.css" rel="stylesheet" type="text/css" />
    <link href="../Scripts/jquery.dataTables.min.css" rel="stylesheet" type="text/css" />
    <script src="../Scripts/jquery-ui.min.js" type="text/javascript"></script>
    <script src="../Scripts/jquery.dataTables.min.js" type="text/javascript"></script>
    <script src="Scripts/TabularLabResult.js" type="text/javascript"></script>
    <link href="../EMR/Styles/TabularLabResult.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="../Scripts/PopupVal.js"></script>
    <style type="text/css">
        .divLoadStatus
        {
            color: #000;
            top: 30%;
            left: 5%;
            position: fixed;
            box-shadow: 1px 2px 13px 9px #888888;
            background: #d7d7d7;
            height: 12%;
            width: 15.90%;
            text-align: center;
        }
    </style>
<script language="JavaScript1.2" type="text/javascript">
			$(document).ready(function () {
	        
             //code for bring the multiword item option on all option checkbox click
             document.getElementById("ChkAllresult").addEventListener("change", function () {
               if (document.getElementById("ChkAllresult").checked) {
                 $('#hdnPdcodeFilter').val($('#hdnPdcodeFilter').val().replace(/^~/, 'ALL~'));
                }
                else{
                document.getElementById("ChkAllresult").checked=false
                }              

               });
               
             

                document.getElementById("TxtFromDate").addEventListener("change", function () {
                var FreqFromDt = $('#TxtFromDate').val()
                FreqFromDt = FreqFromDt.substring(0, 2) + "-" + FreqFromDt.substring(3, 5) + "-" + FreqFromDt.substring(6, 10)
                var FreqPresDt = $('#TxttoDate').val()
                FreqPresDt = FreqPresDt.substring(0, 2) + "-" + FreqPresDt.substring(3, 5) + "-" + FreqPresDt.substring(6, 10)

               if (Date.parse(FreqFromDt) > Date.parse(FreqPresDt)) {
                     $('#TxttoDate').val('')
                 }
               });

              document.getElementById("TxttoDate").addEventListener("change", function () {
                var FreqFromDt = $('#TxtFromDate').val()
                FreqFromDt = FreqFromDt.substring(0, 2) + "-" + FreqFromDt.substring(3, 5) + "-" + FreqFromDt.substring(6, 10)
                var FreqPresDt = $('#TxttoDate').val()
                FreqPresDt = FreqPresDt.substring(0, 2) + "-" + FreqPresDt.substring(3, 5) + "-" + FreqPresDt.substring(6, 10)

               if (Date.parse(FreqFromDt) > Date.parse(FreqPresDt)) {
                     $('#TxttoDate').val('')
                 }
               });
           
             
			
            $('#divtitle').width($('#divcontent').width());
            $('#divtitle').height('6%');
            $('#divtitle').css('left', $('#divcontent').offset().left + 'px');
            $('#divtitle').css('top', ($('#divHeader').height() + $('#DretList').height()) + 8 + 'px');
   
    
        });

        
			 var statusData = new Object();
                statusData.ViewedPatient = '<% =HttpUtility.JavaScriptStringEncode(request("pt_no")) %>';
                statusData.ViewedDocode = '<% =HttpUtility.JavaScriptStringEncode(request("DoCode")) %>';
                statusData.ViewedDescription = 'PD Code: <% =HttpUtility.JavaScriptStringEncode(request("Pd_Code")) %>, PD Description: <% =HttpUtility.JavaScriptStringEncode(request("Pd_Code")) %>, Do Description: <% =HttpUtility.JavaScriptStringEncode(request("DoCode")) %>' + "&searchval=" + escape(sCurWord.toUpperCase()) + "&HoCode=" + '<% =HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("HoCode")))%>';
                statusData.ViewedScreen = 'TabularLabResult.aspx';
                statusData.HashSearch = 'believe';
                statusData.SelectAction = 'View';
                statusData.SearchCriteria = '<% =HttpUtility.JavaScriptStringEncode(request("pt_no")) %>';
                window.parent.updateStatusQueue(statusData);

    </script>
</head>
<body>
    <form id="TabularView" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>
    <asp:UpdateProgress ID="divLoadMessage" runat="server">
        <ProgressTemplate>
            <div class="divLoadStatus">
                Processing.. Please Wait...</div>
        </ProgressTemplate>
    </asp:UpdateProgress>
    <div id="SummaryDiv" style="height: 537px; width: 100%; padding: 5px; margin-top: 1px;
        box-sizing: border-box;">
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <div id="divtitle" runat="server" class="TitleDisplay">
                    Tabular lab Result View
                </div>
                <div style="height:422px; width:100%; background-color: white; margin: 7px 0 7px 0;
                    padding: 6px; box-shadow: 3px 3px 10px grey; overflow: auto; float: left;">
                    <table width="100%">
                        <tr>
                            <td style="width: 5%;">
                                <label style=" font-size:14px;">
                                    From</label></td><td style="width: 22%; padding-right: 8px">
                                        <input id="TxtFromDate" runat="server" type="text" style="width: 80px; display: inline"
                                            class="Mandatory" /></td>
                            <td style="width: 5%">
                            <label style="font-size:14px;">
                                To</label>
                            </td>
                            <td style="width: 22%; padding-right: 8px;">
                                <input id="TxttoDate" runat="server" type="text" style="width: 80px; display: inline;"
                                    class="Mandatory" /></td>
                            <td style="width: 21%">
                            <label style="display:inline-block;font-size:14px;">
                               All Result </label>
                            </td>
                            <td style="width:8%;">
                                <input id="ChkAllresult" runat="server" type="checkbox" /></td>
                            <td style="text-align: left; width:8%;">
                                
                                 <input id="hdnPdcodeFilter" runat="server" type="hidden" />
                                <input id="hdnPddescFilter" runat="server" type="hidden" />
                            </td>
                            <td style="width: 80px">
                                <input id="BtnShow" runat="server" type="button" style="width: 75px; bottom: -1px"
                                    class="NewButton" value="Show" />
                            </td>
                        </tr>
                    </table>
                    <div id="DivTable" runat="server" style="height: 100px; width: 100%; padding-top: 16px;
                        box-sizing: border-box;">
                </div>
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </div>
    </form>
</body>
</html>
