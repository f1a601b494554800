<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="TreatmentBoard.aspx.vb" Inherits="EMR_TreatmentBoard" %>
<%@ Import Namespace="System.Data.OracleClient" %>
<%@ Import Namespace="System.Double" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <title></title>
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" />
   <script type="text/javascript">

         function Print11(obj, ptno, vino, domcode, multivitals, distinctdata) {
             var RequestUrl = null;
             var ReqstType = $(obj).closest("div").attr("data-type");
             var entrydate = $(obj).closest("div").attr("data-entrydate");

             if ('<%=HttpUtility.JavaScriptStringEncode(Request("MenuName"))%>' == "PATIENTCONSULTATION" || '<%=HttpUtility.JavaScriptStringEncode(Request("MenuName"))%>' == "PHARMACY") {
                 RequestUrl = "../AjaxRequest.aspx?ReqType=PrintSummaryPatient_TreatmentBoard&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&MultiVitals=" + '<%=HttpUtility.JavaScriptStringEncode(Request("MultiVitals"))%>' + "&DistinctData=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DistinctData"))%>' + "&Module=TB&ViewType=Print";

                 if ($(obj).closest("div").attr("data-type") == "Drug_chart") {
                     var ReqType = 'PrintDrugChart_TB';
                 }
                 else
                     var ReqType = 'PrintPatientHistory';
             }
             else {
                 RequestUrl = "../AjaxRequest.aspx?ReqType=PrintSummary_TreatmentBoard&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&MultiVitals=" + '<%=HttpUtility.JavaScriptStringEncode(Request("MultiVitals"))%>' + "&ReqstType=" + ReqstType;

                 if (ReqstType == "Treatment_End") {
                     var ReqType = 'Treatment_End';
                 }

                 else if ($(obj).closest("div").attr("data-type") == "Drug_chart") {
                     var ReqType = 'PrintDrugChart_TB';
                 }
                 else
                     var ReqType = 'PrintPatientHistory';
             }

             var RequestType = '<%=HttpUtility.JavaScriptStringEncode(Request("Cmodule"))%>';

             $.ajax({
                 type: "POST",
                 url: RequestUrl,
                 contentType: "application/json; charset=utf-8",
                 dataType: "json",
                 async: false,
                 success: function (data) {
                     if (data.d != "%%") {
                         if (data.d["IPNo"] != null && ReqType != "Treatment_End") {

                             if (data.d["IPNo"][0] != undefined && data.d["IPNo"][0] != null)
                             {
                                 var VisitNo = data.d["IPNo"][0][0]["ip_no"];
                             }

                             if (ptno == undefined)
                                 RequestUrl = "frmPrintView_RP.aspx?RepType=Clinical_Documentation_TB&VisitNo=" + VisitNo + "&Module=TB&Page=" + "<%=HttpUtility.JavaScriptStringEncode(Request("CModule"))%>";
                             else
                                 RequestUrl = "frmPrintView_RP.aspx?RepType=Clinical_Documentation_TB&Module=TB&VisitNo=" + VisitNo + "&Page=" +  '<%=HttpUtility.JavaScriptStringEncode(Request("MenuName"))%>';
                         }
                         else {

                             if (ptno == undefined) {
                                 if (ReqstType == "Treatment_End")
                                     RequestUrl = "frmPrintView_RP.aspx?RepType=EOE&Module=TB&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&MultiVitals=" + '<%=HttpUtility.JavaScriptStringEncode(Request("MultiVitals"))%>' + "&DistinctData=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DistinctData"))%>' + "&Module=TB&ctrlID=" + (ctrlid) + "&ViewType=" + ReqstType;

                                 else if ($(obj).closest("div").attr("data-type") == "Drug_chart")
                                     RequestUrl = "../EMR/TreatmentBoard.aspx?MenuName=DRUG_CHART&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&MultiVitals=" + '<%=HttpUtility.JavaScriptStringEncode(Request("MultiVitals"))%>' + "&DistinctData=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DistinctData"))%>' + "&Module=TB&ViewType=" + ReqType + "&Cdate=" + (entrydate) + "&CvSlno=" + (vino) + "&TrSlno=";
                                 else
                                     RequestUrl = "frmPrintView_RP.aspx?RepType=Patient_HistoryTB&CModule=TB&ViewType=Patient_HistoryTB&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>';
                             }
                             else {
                             }
                         }
                     }
                     else {
                         if (ptno == undefined) {
                             var Dates = '<%=HttpUtility.JavaScriptStringEncode(Request("visitdate"))%>'.split("+");
                             var Ddate = Dates[0];
                             if (Dates[1] != "" && Dates[1] != undefined)
                                 var TDate = Dates[1];
                             else
                                 var TDate = Dates[0];

                             var FDate = addYears(Ddate);
                             FDate = FDate.split("/").join("-");
                             TDate = TDate.split("/").join("-");
                         }
                     }

                 },
                 error: function () {
                     alert('Error while calling webservice');
                 }
             });

             window.open(RequestUrl, "_blank");

         }

         function fnHistoryPrint(obj, ptno, vino, domcode, multivitals, distinctdata) {
             var ReqstType = null;
             var entrydate = $(obj).closest("div").attr("data-entrydate");
             var docode = domcode.trim();
             var opnkey = vino;
             var visitdate = entrydate;
             if ($(obj).closest("div").attr("data-type") == "EndOfEncounter") {
                 ReqstType = "EndOfEncounterPrint";

             }
             if (ptno == "undefined" || ptno == undefined) {
                 if ('<%=HttpUtility.JavaScriptStringEncode(Request("CModule"))%>' == "BASICS") {
                     RequestUrl = "../AjaxRequest.aspx?ReqType=PrintSummaryPatient_TreatmentBoard&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&DoCode=" + docode + "&opn_key=" + opnkey + "&VisitDate=" + visitdate + "&From=" + '<%=HttpUtility.JavaScriptStringEncode(Request("From"))%>' + "&EntryFrom=" + '<%=HttpUtility.JavaScriptStringEncode(Request("EntryFrom"))%>' + "&VisitNo=" + VisitNo + "&MultiVitals=" + '<%=HttpUtility.JavaScriptStringEncode(Request("MultiVitals"))%>' + "&VisitSlNo=" + VisitNo + "&Cmodule=" + '<%=HttpUtility.JavaScriptStringEncode(Request("Cmodule"))%>';
                 } else {
                     RequestUrl = "../AjaxRequest.aspx?ReqType=Treatment_Summary&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&DoCode=" + docode + "&opn_key=" + opnkey + "&IpNo=" + VisitNo + "&Mode=" + 'IP' + "&IpDate=" + visitdate + "&AdmitDate=" + visitdate + "&CvSlno=" + '<%=HttpUtility.JavaScriptStringEncode(Request("CvSlno"))%>' + "&TrSlno=" + '<%=HttpUtility.JavaScriptStringEncode(Request("TrSlno"))%>' + "&VisitNo="+ VisitNo +"&Module=TB&ViewType=Print";
                 }
             }
             else {
                 RequestUrl = "../AjaxRequest.aspx?ReqType=PrintSummaryPatient_TreatmentBoard&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&VisitDate=" + $('#hidTreatmentTDate').val() + "&Page=Treatment&Fdate=" + $("#hidTreatmentFDate").val() + "&Tdate=" + $("#hidTreatmentTDate").val() + "&Module=WE&ViewType=" + '<%=HttpUtility.JavaScriptStringEncode(Request("ViewType"))%>';
             }

             if ('<%=HttpUtility.JavaScriptStringEncode(Request("MenuName"))%>' == "PATIENTCONSULTATION" || '<%=HttpUtility.JavaScriptStringEncode(Request("MenuName"))%>' == "PHARMACY") {
                 if (ReqType == "Pharmacy")
                     var ReqType = 'PrintPatientHistory';
                 else if ($(obj).closest("div").attr("data-type") == "Drug_chart") {
                     var ReqType = 'PrintDrugChart_TB';
                 }
                 else
                     var ReqType = 'PrintPatientHistory';

             } else {
                 var ReqType = 'PrintSummaryPatient_TreatmentBoard';
             }

             $.ajax({
                 type: "POST",
                 url: RequestUrl,
                 contentType: "application/json; charset=utf-8",
                 dataType: "json",
                 async: false,
                 success: function (data) {
                     if (data.d != "%%") {
                         if (data.d["IPNo"] != null && ReqType != 'changereportfromEnd') {
                             if (ptno == "undefined" || ptno == undefined) {
                                 if (ReqstType == "PrintSummaryPatient_TreatmentBoard") {
                                     docode = escape(docode);
                                     if (data.d["IPNo"][0] != undefined) {
                                         RequestUrl = "~/AjaxRequest.aspx?ReqType=PrintSummaryPatient_TreatmentBoard&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&DoCode=" + docode + "&opn_key=" + opnkey + "&IpNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&Mode=" + 'IP' + "&IpDate=" + visitdate + "&AdmitDate=" + visitdate + "&VisitNo=" +( VisitNo)+"";
                                     }
                                     else {
                                         RequestUrl = "~/AjaxRequest.aspx?ReqType=PrintSummaryPatient_TreatmentBoard&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&DoCode=" + docode + "&opn_key=" + opnkey + "&IpNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&Mode=" + 'IP' + "&IpDate=" + visitdate + "&AdmitDate=" + visitdate + "&VisitNo=" + data.d["IPNo"][0][0]["ip_no"] + "";
                                     }


                                     window.open(RequestUrl, "_blank");
                                 }
                                 else {

                                     if (data.d["IPNo"][0] != undefined) {
                                         RequestUrl = "frmPrintView_RP.aspx?RepType=Treatment_EndTB&VisitNo=" + VisitNo + "&Module=TB";

                                     }
                                     else
                                         RequestUrl = "frmPrintView_RP.aspx?RepType=Treatment_EndTB&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&Module=TB";

                                 }

                             }
                             else
                                 window.open(RequestUrl, "_blank");
                         }
                     }
                 },
                 error: function () {
                     alert('Error while calling webservice');
                 }
             });

         }
         function LoadTreatBoard(Pt_No, VisitNo, DoCode, MultiVitals, DistinctVitalDataDet) {


             if ('<%=HttpUtility.JavaScriptStringEncode(Request("MultiVitals"))%>' == "N") {
                 if (VisitNo == undefined || VisitNo == "undefined") {
                     var Dates = '<%=HttpUtility.JavaScriptStringEncode(Request("visitdate"))%>'.split("+");
                     var Ddate = Dates[0];
                     if (Dates[1] != "" && Dates[1] != undefined)
                         var TDate = Dates[1];
                     else
                         var TDate = Dates[0];

                     var FDate = addYears(Ddate);
                     FDate = FDate.split("/").join("-");
                     TDate = TDate.split("/").join("-");

                     RequestUrl = "../AjaxRequest.aspx?ReqType=Treatment_Summary&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&VisitDate=" + $('#hidTreatmentTDate').val() + "&Page=Treatment&Fdate=" + $("#hidTreatmentFDate").val() + "&Tdate=" + $("#hidTreatmentTDate").val() + "&Module=WE&ViewType=" + '<%=HttpUtility.JavaScriptStringEncode(Request("ViewType"))%>' + "&From=TREATMENT" + "&OraConn=" + '<%=HttpUtility.JavaScriptStringEncode(Request("OraConn"))%>' + "&ctrlID=" +(ctrlid)+"&Cmodule=" + '<%=HttpUtility.JavaScriptStringEncode(Request("Cmodule"))%>' + "&IpNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&Cfdate=" + FDate + "&AdmitDate=" + '<%=HttpUtility.JavaScriptStringEncode(Request("visitdate"))%>' + "&Module=TB";
                 }

                 else
                     RequestUrl = "../AjaxRequest.aspx?ReqType=PrintSummaryPatient_TreatmentBoard&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&MultiVitals=" + '<%=HttpUtility.JavaScriptStringEncode(Request("MultiVitals"))%>' + "&DistinctData=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DistinctData"))%>' + "&Module=TB&ViewType=" + '<%=HttpUtility.JavaScriptStringEncode(Request("ViewType"))%>' + "&From=TREATMENT";
             }

             else
                 RequestUrl = "../AjaxRequest.aspx?ReqType=PrintSummaryPatient_TreatmentBoard&pt_no=" + '<%=HttpUtility.JavaScriptStringEncode(Request("pt_no"))%>' + "&VisitNo=" + '<%=HttpUtility.JavaScriptStringEncode(Request("VisitNo"))%>' + "&DoCode=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>' + "&MultiVitals=" + '<%=HttpUtility.JavaScriptStringEncode(Request("MultiVitals"))%>' + "&DistinctData=" + '<%=HttpUtility.JavaScriptStringEncode(Request("DistinctData"))%>' + "&Module=TB&ViewType=" + '<%=HttpUtility.JavaScriptStringEncode(Request("ViewType"))%>' + "&From=TREATMENT";;

             $.ajax({
                 type: "POST",
                 url: RequestUrl,
                 contentType: "application/json; charset=utf-8",
                 dataType: "json",
                 async: false,
                 success: function (data) {

                 },
                 error: function () {
                     alert('Error while calling webservice');
                 }
             });


         }
         function addYears(Cdate) {

             var CvDate = Cdate.split("/");

             var ConvDate = (parseInt(CvDate[0], 10)) + "/" + (parseInt(CvDate[1], 10)) + "/" + parseInt(CvDate[2], 10);


             var data = ConvDate.split("/").join("-");

             return data;
         }

         function Format(Datestr) {

             var datee = new Date(Datestr);


             var strconvert = datee.toISOString();

             var ConvDate = strconvert.toString();


             dateinispilt = ConvDate.split("T");

             ConvDate = dateinispilt[0].split('-')[2] + dateinispilt[0].substring(2, 5) + dateinispilt[0].split('-')[0];

             return ConvDate;
         }

</script>
</head>
<body>

     <div>
        <div>
             <input type="hidden" id="hdnMoreDetails" runat="server" />
                    <asp:Repeater runat="server" ID="rptDrugAllergyHistory">
                        <HeaderTemplate>
                                     <div class="SubText" style="padding: 2px; margin-top: 7px; margin-bottom: -7px;" id="divdrgAllergies" runat="server">Drug Allergies </div>
            <div style="height: auto;">
                <table class="Grid">
                        </HeaderTemplate>
                        <ItemTemplate>
                                    <tr class="TableData" style="height: 30px;">
                                        <td nowrap align="left" width="1%" style="width:1%; text-align:left;word-break: break-word; white-space: normal; line-height: 12px; " >
                                            <%#Convert.ToString(IIf(Container.DataItem("ExternalMedicine") = "Y", "<span style='color:red;text-align:right;font-weight:bold;'> E </span>", ""), System.Globalization.CultureInfo.CurrentCulture)%>                                  
                                        </td>
                                        <td  align="left" style="word-break: break-word; white-space: normal; text-align:left; width:11%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblDrgSrtDt" Text='<%#Convert.ToString(Container.DataItem("StartDate"), System.Globalization.CultureInfo.CurrentCulture)%>' />
                                        </td>
                                        <td align="left" style="word-break: break-word; white-space: normal; text-align:left;width:11%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblDrgEdDt" Text='<%#Convert.ToString(Container.DataItem("EndDate"), System.Globalization.CultureInfo.CurrentCulture)%>' />
                                        </td>
                                        <td align="left" style="word-break: break-word; white-space: normal; text-align:left; width:11%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblDrgGnm" Text='<%#Convert.ToString(Container.DataItem("GenericName"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>
                                        </td>
                                        <td align="left" style="word-break: break-word; white-space: normal; text-align:left; width:11%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblDrgGItm" Text='<%#Convert.ToString(Container.DataItem("MedicineItem"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>
                                            <input type="hidden" id="hidGenericCode" runat="server" value='<%#Convert.ToString(Container.DataItem("GenericCode"), System.Globalization.CultureInfo.CurrentCulture)%>' />
                                        </td>
                                        <td id="Td1" runat="server" align="left" style="word-break: break-word; white-space: normal; text-align:left; width:18%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblDrgRmrk" Text='<%#Convert.ToString(Container.DataItem("remarks"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>

                                        </td>
                                         <td id="Td2" runat="server" align="left" style="word-break: break-word; white-space: normal; text-align:left; width:18%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblReason" Text='<%#Convert.ToString(Container.DataItem("PAC_REASON"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>
                                        </td>
                                        <td id="Td3" runat="server" align="left" style="word-break: break-word; white-space: normal; text-align:left; width:18%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblusername" Text='<%#Convert.ToString(Container.DataItem("UserName"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>
                                        </td>
                                    </tr>
                                </ItemTemplate>
                        <FooterTemplate>
        <tr id="trEmpty" Visible="False" runat="server">
            <td colspan="8" align="center">
                No records found.
            </td>
        </tr>
        </table>
    </FooterTemplate>
                    </asp:Repeater>


                            <asp:Repeater runat="server" ID="rptOtherAllergyHistory">
                <HeaderTemplate>
                                    <div class="SubText" style="padding: 2px; margin-top: 7px; margin-bottom: -7px;" id="divotherAllergies" runat="server">Other Allergies </div>
    <div style="height: auto; top: 0; position: relative;">
        <table class="Grid">
                </HeaderTemplate>
                    <ItemTemplate>
                        <tr >
                            <td align="left" style="word-break: break-word; white-space: normal; text-align:left;width:11%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                <asp:Label runat="server" ID="lblOthrSrtDt" Text='<%#Convert.ToString(Container.DataItem("StartDate"), System.Globalization.CultureInfo.CurrentCulture)%>' />
                            </td>
                            <td align="left" style="word-break: break-word; white-space: normal; text-align:left;width:11%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                <asp:Label runat="server" ID="lblOthrEdDt" Text='<%#Convert.ToString(Container.DataItem("EndDate"), System.Globalization.CultureInfo.CurrentCulture)%>' />
                            </td>
                            <td style="word-break: break-word; white-space: normal; text-align:left;width:11%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                <asp:Label runat="server" ID="lblOthrGType" Text='<%#Convert.ToString(Container.DataItem("ALGYTYPE"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>
                            </td>
                            <td  style="word-break: break-word; white-space: normal; text-align:left;width:11%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                <asp:Label runat="server" ID="lblOthrAllergy" Text='<%#Convert.ToString(Container.DataItem("OtherAllergy"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>
                                        </td>
                                        <td id="Td4" runat="server" align="left" nowrap style="line-height: 12px; width: 18%; word-break: break-word; white-space: normal; padding-left:3px; vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblOthrRmrk" Text='<%#Convert.ToString(Container.DataItem("Remarks"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>
                                        </td>
                                         <td id="Td2" runat="server" align="left" nowrap style="line-height: 12px; width: 18%; word-break: break-word; white-space: normal; padding-left:3px;vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblOtherReason" Text='<%#Convert.ToString(Container.DataItem("PAC_REASON"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>
                                        </td>
                                          <td id="Td5" runat="server" align="left" style="word-break: break-word; white-space: normal; text-align:left; width:18%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;">
                                            <asp:Label runat="server" ID="lblusername" Text='<%#Convert.ToString(Container.DataItem("UserName"), System.Globalization.CultureInfo.CurrentCulture)%>'></asp:Label>
                                        </td>
                                    </tr>
                                </ItemTemplate>
                    <FooterTemplate>
        <tr id="trEmpty" Visible="False" runat="server">
            <td colspan="7" align="center">
                No records found.
            </td>
        </tr>
        </table></FooterTemplate>
                </asp:Repeater>

                        </div>

                    </div>
            </div>
         <div class="divdisplay">
            </div>
        <div id="divViewVisitDatesHistory" runat="server" class="LGBorder divConsultdate" style="overflow-y: auto;position:absolute;top:61px;">
        </div>

</body>
</html>
