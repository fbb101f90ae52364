<%@ Page Title="" Language="VB" AutoEventWireup="false" CodeFile="IPDischargeSummary.aspx.vb" Inherits="EMR_IPDischargeSummary" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title></title>
    <link href="../CSS/StyleReport.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/EMRPatientRecord.css" rel="Stylesheet" type="text/css" />
    <script type="text/javascript" src="../jqueryui/js/jquery-1.9.0.js"></script>
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
   
    <script type="text/javascript">
    $(document).ready(function () {
            if ('<%=HttpUtility.JavaScriptStringEncode(Request("Disdate"))%>' != "") {
                $('#IPDateSelDiv ul li').removeClass('MenuActive');
                $('#IPDateSelDiv ul li').each(function () {
                    if ($(this).attr('data-disdate') == '<%=HttpUtility.JavaScriptStringEncode(Request("Disdate"))%>') {
                        $(this).addClass('MenuActive');
                    }
                });
            }
            ////            if ('<%=HttpUtility.JavaScriptStringEncode(Request("CallFrom"))%>' == "PreDischargeSummary") {

            ////                RequestUrl = "LabResults.aspx?Pt_No=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&IpNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("IpNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&AdmitDate=" + '<%=HttpUtility.JavaScriptStringEncode(Request("AdmitDate"))%>' + "&Page=Treatment&Fdate=" + '<%=HttpUtility.JavaScriptStringEncode(Request("AdmitDate"))%>' + "&Tdate=" + '<%=DateTime.Today.ToString("dd/MM/yyyy")%>';
            ////                window.open(RequestUrl, '_self');
            ////            }
            ////            else {

            ////                RequestUrl = "LabResults.aspx?Pt_No=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&IpNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("IpNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&AdmitDate=" + '<%=HttpUtility.JavaScriptStringEncode(Request("AdmitDate"))%>' + "&Page=Treatment&Fdate=" + '<%=HttpUtility.JavaScriptStringEncode(Request("AdmitDate"))%>' + "&Tdate=" + '<%=DateTime.Today.ToString("dd/MM/yyyy")%>';
            ////                window.open(RequestUrl, '_self');

            ////            }
            RequestUrl = "LabResults.aspx?Pt_No=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&IpNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("IpNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&AdmitDate=" + '<%=HttpUtility.JavaScriptStringEncode(Request("AdmitDate"))%>' + "&Page=Treatment&Fdate=" + '<%=HttpUtility.JavaScriptStringEncode(Request("AdmitDate"))%>' + "&Tdate=" + '<%=DateTime.Today.ToString("dd/MM/yyyy")%>';
            window.open(RequestUrl, '_self');
            
            });

            function ShowLabResults() {
                RequestUrl = "LabResults.aspx?Pt_No=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&IpNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("IpNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&AdmitDate=" + '<%=HttpUtility.JavaScriptStringEncode(Request("AdmitDate"))%>' + "&Page=Treatment&Fdate=" + '<%=HttpUtility.JavaScriptStringEncode(Request("AdmitDate"))%>' + "&Tdate=" + '<%=DateTime.Today.ToString("dd/MM/yyyy")%>';
                window.open(RequestUrl, '_self');
            }

            function AddSelectClass() {
                $('#DivDischarge,#DivApproved').css({ '-webkit-user-select': 'text', '-moz-user-select': 'text', '-ms-user-select': 'text', 'user-select': 'text' });
            }

            $(document).on('click', '#imgbtnclose', function () {
                RequestUrl = "EMRPatientRecord.aspx?Pt_No=" + '<%=HttpUtility.JavaScriptStringEncode(Request("Pt_No"))%>' + "&ViewType=" + '<%=HttpUtility.JavaScriptStringEncode(Request("ViewType"))%>';
                window.open(RequestUrl, '_self');

            });

            if ('<%=HttpUtility.JavaScriptStringEncode(Request("Popup"))%>' == "1") {
                $('.inPat .allPat').removeClass('allPat').addClass('DivPat');
                $('.allFoot .DivCon').removeClass('DivCon').addClass('DivFoot');
                
                $('.inPat .DivPat').each(function (i, o) {
                    if ((i + 1) % 2 == 0) {
                        $(this).css({ 'background-color': 'WhiteSmoke' });
                    }
                });
                $('.allFoot .DivFoot').each(function (i, o) {
                    if ((i + 1) % 2 == 0) {
                        $(this).css({ 'background-color': 'WhiteSmoke' });
                    }
                });
                function DC() {
                    $('.inPat').append($('.divLable2').width());
                    $('.allFoot').append($('.divLable2').width());
                }
            }
       
    </script>
</head>
<body>
    <form id="frmDisSummary" runat="server" style="padding-top: 40px;">
    <input type="hidden" runat="server" id="hdnDsslno" />
    <div id="DivPageToolBar" style="display: none;">
    <div id="IPDateSelDiv" runat="server">
        </div>
    </div>
    <div id="divTools1" class="tblReportTools" style="vertical-align: middle;" runat="server">
        <a href="javascript:window.print();">
            <img src="../Img/Icon_Print.jpg" alt="Print" title="Print Report" style="border: none;float:right" id="imgPrint" runat="server" /></a> <a href="javascript:$('#imgbtnclose').click();">
                    <img id="imgbtnclose" alt="Close" title="Close" src="../img/Icon_Close.jpg" style="border: none;float:right" onclick="" runat="server" /></a>
    </div>
    <div id="DivDischarge" style="height: 96%; width: 100%; padding: 0px;display:table;" runat="server">
    </div>
    <div class='DashContent' style='margin-bottom: 0px; overflow: visible;'>
        <div id='divLabResults'>
        </div>
        <div id='divRadiologyResults'>
        </div>
    </div>
        <div id="DivApproved" style="width: 100%; padding: 0px; float: left; padding-top: 5px;" runat="server">
    </div>
    <input type="hidden" runat="server" id="hdnDocSelEnable" />
    </form>
</body>
</html>
