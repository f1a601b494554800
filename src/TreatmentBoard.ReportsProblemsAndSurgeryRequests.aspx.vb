Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core


Partial Class EMR_TreatmentBoard
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "webMethods"

    ''' <summary>
    ''' Three web methods each build one HTML panel for the treatment board from a patient number
    ''' and return it as a string: reports and notes from comp-exam records, the patient's clinical
    ''' problem text, and the patient's surgery requests. They share no state. Each reads its inputs
    ''' from the paramData dictionary, queries a business-layer object, and appends markup to a
    ''' StringBuilder. When there is nothing to show, each returns an empty string, so the caller
    ''' gets no panel. An exception, such as a missing dictionary key or a RowCount that is not
    ''' numeric, is logged with the method name and request URL and becomes an empty string.
    ''' Descriptions and remarks are HTML-encoded before they are placed in the markup.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function ReportsAndnotes(paramData As Dictionary(Of String, String)) As String
        Try
            Dim objEMRItemBLL As New EMRItemBLL()
            Dim dsdetails As New DataSet()
            Dim dt As New DataTable()
            Dim sb As New StringBuilder()

            Dim SFunc As New GenFunction()

            Dim strDoctorCode As String = ""

            Dim strPtNo As String = paramData("PtNo")
            Dim strVisitNo As String = paramData("VisitNo")
            Dim strDoCode As String = paramData("DoCode")
            Dim strMultiVitals As String = paramData("MultiVitals")
            Dim strMyData As String = paramData("Mydata")
            Dim strExpandMode As String = paramData("ExpandMode")
            Dim PresDispMode As Integer = 0
            Dim strFirstVitalDateTime As String = ""

            ' RowCount is converted implicitly to Integer, so a non-numeric value throws and ends
            ' in the Catch. The value is passed as the last argument to LoadCompExam, which
            ' decides how it limits the records.
            Dim rowCount As Integer = paramData("RowCount")
            Dim AllergyQueryLoad As Boolean = False
            Dim btnAllergyDetailsLenReg As String = ""
            Dim MyTotalHt_G As String = ""
            Dim MyTotalWt As String = ""

            If (strMyData = "Y") Then
                strDoctorCode = strDoCode
            End If

            Dim objHosSettingDTO As New HospitalSettingsDto()
            Dim objHosSettingBLL As New SettingsBLL()
            Dim objOpConsultBLL As New OpConsultBLL()
            Dim dtDetails As New DataTable()
            Dim dtComp As New DataTable()

            ' The patient number is the only caller-supplied value in this query. The other
            ' arguments are fixed and are passed as they stand.
            dtDetails = objEMRItemBLL.LoadCompExam(0, 8, strPtNo, "", "", "Y", rowCount)
            If dtDetails.Rows.Count > 0 Then

                ' Only rows whose COMPEXAMTYPE is 8 are kept. The Length check is needed because
                ' CopyToDataTable throws on an empty row set. With no match, dtComp stays the new
                ' empty table and nothing is written.
                If (dtDetails.Select("COMPEXAMTYPE = 8").Length > 0) Then
                    dtComp = dtDetails.Select("COMPEXAMTYPE = 8").CopyToDataTable()

                End If
                ' The opening tags, the rows and the closing tags each depend on the same row
                ' count. An empty dtComp therefore yields no markup, and the closing divs always
                ' match the opening ones.
                If dtComp.Rows.Count > 0 Then

                    sb.AppendLine("<div id='divReports'  class='TSDashBoard ThirtyPerW LGBorder  '>")
                    sb.AppendLine("<h4 >REPORTS AND NOTES <img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                    sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")

                End If

                If dtComp.Rows.Count > 0 Then
                    ' Each record gives a heading from DESCRIPTION and a body from REMARKS.
                    ' ToString turns a DBNull into an empty string, so a null column gives an
                    ' empty div rather than an error.
                    For Each dr As DataRow In dtComp.Rows
                        sb.AppendLine("<div class='SubTextSummary'>" & HttpUtility.HtmlEncode(dr("DESCRIPTION").ToString()) & "</div>")
                        sb.AppendLine("<div class='divArticle'>" & HttpUtility.HtmlEncode(dr("REMARKS").ToString()) & "</div>")

                    Next

                End If


                If dtComp.Rows.Count > 0 Then
                    sb.AppendLine("</div>")
                    sb.AppendLine("</div>")
                End If
                dtComp.Clear()
            End If

            ' Empty when the patient has no records, or when none of them has type 8.
            Return sb.ToString()
        Catch Exp As Exception
            Dim gn As New GenFunction
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & Exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Exp, "", "")
            Return ""
        End Try
    End Function

    <WebMethod()> _
    Public Shared Function ClinicalProblems(paramData As Dictionary(Of String, String)) As String
        Try
            Dim objEMRItemBLL As New EMRItemBLL()
            Dim dsdetails As New DataSet()
            Dim dt As New DataTable()
            Dim sb As New StringBuilder()

            Dim SFunc As New GenFunction()

            Dim strDoctorCode As String = ""

            Dim strPtNo As String = paramData("PtNo")
            Dim strVisitNo As String = paramData("VisitNo")
            Dim strDoCode As String = paramData("DoCode")
            Dim strMultiVitals As String = paramData("MultiVitals")
            Dim strMyData As String = paramData("Mydata")
            Dim strExpandMode As String = paramData("ExpandMode")
            Dim PresDispMode As Integer = 0
            Dim strFirstVitalDateTime As String = ""

            ' A non-numeric RowCount throws here, and the Catch returns an empty string even
            ' though the clinical problem query never receives this value.
            Dim rowCount As Integer = paramData("RowCount")
            Dim AllergyQueryLoad As Boolean = False
            Dim btnAllergyDetailsLenReg As String = ""
            Dim MyTotalHt_G As String = ""
            Dim MyTotalWt As String = ""

            If (strMyData = "Y") Then
                strDoctorCode = strDoCode
            End If

            Dim objHosSettingDTO As New HospitalSettingsDto()
            Dim objHosSettingBLL As New SettingsBLL()
            Dim objOpConsultBLL As New OpConsultBLL()
            Dim dtDetails As New DataTable()
            Dim dtComp As New DataTable()
            Dim sbClinicalProblem As New StringBuilder()

            Dim dtCP As New DataTable()
            ' Only the patient number is passed. The Mydata doctor filter and RowCount play no
            ' part in this panel.
            dtCP = objOpConsultBLL.GetClinicalProblemDetails(strPtNo)
            If dtCP.Rows.Count > 0 Then
                ' Only the first row's CPC_CLPROBLEM is shown, and any further rows are ignored. A
                ' null value leaves sbClinicalProblem empty, so no panel is written.
                If Not IsDBNull(dtCP.Rows(0).Item("CPC_CLPROBLEM")) Then
                    ' The text is encoded before line breaks become <br />, so those tags are the
                    ' only raw markup. CRLF is replaced before lone CR and LF, so each CRLF gives
                    ' one break, not two.
                    sbClinicalProblem.AppendLine("<div class='divArticle'>" & HttpUtility.HtmlEncode(dtCP.Rows(0).Item("CPC_CLPROBLEM").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & "</div>")
                End If
            End If
            dtComp.Clear()
            ' The panel is wrapped around the content only when content exists, so a patient
            ' without problem text gets an empty string.
            If sbClinicalProblem.Length > 0 Then
                sb.AppendLine("<div id='divClinicalProblem' class='TSDashBoard ThirtyPerW LGBorder '>")
                sb.AppendLine("<h4>CLINICAL PROBLEM<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                sb.AppendLine(sbClinicalProblem.ToString())

                sb.AppendLine("</div>")
                sb.AppendLine("</div>")
                sbClinicalProblem.Clear()
            End If

            Return sb.ToString()
        Catch Exp As Exception
            Dim gn As New GenFunction
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & Exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Exp, "", "")
            Return ""
        End Try
    End Function

    <WebMethod()> _
    Public Shared Function LoadSurgeyRequest(paramData As Dictionary(Of String, String)) As String
        Try
            Dim BLL As New TreatmentBoardBLL()
            Dim ds As New DataSet
            Dim dt As New DataTable
            Dim sb As New StringBuilder
            Dim SFunc As New GenFunction
            Dim strDoctorCode As String = ""


            Dim strPtNo As String = paramData("PtNo")
            Dim strVisitNo As String = paramData("VisitNo")
            Dim strDoCode As String = paramData("DoCode")
            Dim strMultiVitals As String = paramData("MultiVitals")
            Dim strMyData As String = paramData("Mydata")
            Dim strExpandMode As String = paramData("ExpandMode")
            Dim PresDispMode As Integer = 0
            Dim strFirstVitalDateTime As String = ""


            ' The same implicit Integer conversion applies. A non-numeric RowCount sends this
            ' method to the Catch before any surgery data is read.
            Dim rowCount As Integer = paramData("RowCount")
            Dim AllegyQeryLoad As Boolean = False
            Dim btnAllergyDetailsLenReg As String = ""
            If (strMyData = "Y") Then
                strDoctorCode = strDoCode
            End If

            Dim SurgeryBLL As New TheaterBLL()
            Dim dt_SurgeryReqList As New DataTable()
            Dim dt_SurgeryReqListFiltered As New DataTable()
            Dim cnt As Integer = 0

            ' This setting decides whether the table has an Assessment Status column. The header
            ' and every row test the same value, so the cell counts stay in step. With the column
            ' on, Remarks narrows from 25% to 10% to make room.
            Dim AssessmentEnabled As String = SurgeryBLL.GetAssessmentEnabled()
            ' All surgery requests for the patient are loaded. The grouping below works on a copy.
            dt_SurgeryReqList = SurgeryBLL.GetMasterData("", strPtNo, "", "", "")
            dt_SurgeryReqListFiltered = dt_SurgeryReqList.Copy()

            '-- GROUPING
            Dim dtTable As DataTable
            ' Every name listed here must exist in the loaded table, or ToTable throws and the
            ' method returns an empty string.
            Dim Cols As String() = {"ReqNo", _
                                   "SurgeryName", _
                                   "SurgeryCode", _
                                   "SurgeryType", _
                                   "SurgeryTypeCode", _
                                   "DoctorCode", _
                                   "DoctorName", _
                                   "Priority", _
                                   "AnsType", _
                                   "SurgeryDate", _
                                   "AnsTypeCode", _
                                   "Remarks", _
                                   "Saved", _
                                   "Removed", _
                                   "RQ_STATUS", _
                                   "RequestStatus", _
                                   "WoundLevel", _
                                   "PaymentType", _
                                   "SurgeryDuration", _
                                   "SurgeryCptCode", _
                                   "Assessmentstatus", _
                                   "SRC_ASSESSTATUS", _
                                   "SurgeryAliasName", _
                                   "Reschedule", _
                                   "Medical", _
                                   "Surgical", _
                                   "Obs", _
                                   "AdmsnOthers", _
                                   "AdmsnOthersDetails", _
                                   "SRC_ACCOMODATIONTYPE", _
                                   "Site", _
                                   "Side", _
                                   "SurgicalAssistant", _
                                   "IsolationRoom", _
                                   "PreAnaesthesiaApp", _
                                   "BloodRequired", _
                                   "NoofUnits", _
                                   "Type", _
                                   "BloodInvestigation", _
                                   "SignificantMedical", _
                                   "SS_CODE", _
                                   "cnt", _
                                   "bookcnt", _
                                   "SurgeryFreeText", _
                                   "PreOperativeInstruct", _
                                   "Prn_Stopmedicinedays", _
                                   "Prc_Anticoagmedication", _
                                   "Prc_Medicines"}
            ' ToTable with distinct set to True keeps one row for each distinct combination of the
            ' listed columns. Source rows that differ only in columns outside the list collapse
            ' into one displayed request.
            dtTable = New DataView(dt_SurgeryReqListFiltered).ToTable(True, Cols)
            '----END GROUPING

            If dtTable.Rows.Count > 0 Then
                ' data-count holds the number of grouped requests. This is also the last serial
                ' number the loop writes.
                sb.AppendLine("<div id='divSurgeryReqData'><div id='divSurgeryReq' class='TSDashBoard SixtyPerW LGBorder  W98' data-count='" & dtTable.Rows.Count & "'>")
                sb.AppendLine("<h4> SURGERY REQUEST <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' data-value=""0"" title='Maximize View' /></h4>")
                sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                sb.AppendLine("<table class='TableData FS11 TableDataHover' cellspacing='0' cellpadding='5' style='width:100%;'>")
                sb.AppendLine("<tr>")
                sb.AppendLine("<td class='TableHead' style='width:5%;'>Sl#</td>")
                sb.AppendLine("<td class='TableHead' style='width:15%;'>Req. To Date</td>")
                sb.AppendLine("<td class='TableHead' style='width:15%;'>Referred To</td>")
                sb.AppendLine("<td class='TableHead' style='width:25%;'>Requested Surgery</td>")
                sb.AppendLine("<td class='TableHead' style='width:15%;'>Req. Status</td>")
                If AssessmentEnabled = "Y" Then
                    sb.AppendLine("<td class='TableHead' style='width:15%;'>Assessment Status</td>")
                    sb.AppendLine("<td class='TableHead' style='width:10%;'>Remarks</td>")
                Else
                    sb.AppendLine("<td class='TableHead' style='width:25%;'>Remarks</td>")
                End If

                sb.AppendLine("</tr>")
                cnt = 0

                ' Rows are sorted by surgery date, newest first. cnt numbers them from 1 in that
                ' order, so the serial reflects date order and not request number.
                For Each dr1 As DataRow In dtTable.Select("", "surgerydate desc")

                    cnt += 1

                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td class='TableData'>" & cnt & "</td>")
                    ' A null SurgeryDate gives an empty cell. Otherwise the date is shown as
                    ' day/month/year with a 12-hour time and AM/PM marker.
                    sb.AppendLine("<td class='TableData'>" & If(IsDBNull(dr1("SurgeryDate")), "", SFunc.GetDateString(CDate(dr1("SurgeryDate")), "dd/MM/yyyy hh:mm:ss tt")) & "</td>")
                    ' The doctor name is put into proper case before encoding. A null name leaves
                    ' only the Dr. prefix in the cell.
                    sb.AppendLine("<td class='TableData'> Dr. " & HttpUtility.HtmlEncode(StrConv(dr1("DoctorName").ToString(), VbStrConv.ProperCase)) & "</td>")

                    Dim strSurgeryName As String = ""
                    ' Val reads the leading number of cnt, so an empty or non-numeric value counts
                    ' as 0. Above 1, the name comes from GetMultipleSurNameRequest by request
                    ' number. Otherwise the single name is used, and a present SurgeryFreeText
                    ' replaces Surgeryname because it is assigned second.
                    If Val(dr1("cnt").ToString()) > 1 Then
                        strSurgeryName = SurgeryBLL.GetMultipleSurNameRequest(dr1("ReqNo"))
                    Else
                        If Not IsDBNull(dr1("Surgeryname")) Then
                            strSurgeryName = HttpUtility.HtmlEncode(StrConv(dr1("Surgeryname"), VbStrConv.ProperCase))
                        End If
                        If Not IsDBNull(dr1("SurgeryFreeText")) Then
                            strSurgeryName = HttpUtility.HtmlEncode(StrConv(dr1("SurgeryFreeText"), VbStrConv.ProperCase))
                        End If
                    End If
                    ' The red M marker appears when either cnt or bookcnt is above 1. It is placed
                    ' before the surgery name in the same cell.
                    sb.AppendLine("<td class='TableData'>" & IIf(dr1("cnt") > 1 Or dr1("bookcnt") > 1, "<div title='Multiple Surgery' class='Legend' style='display:block; color:red; margin-top: -2px;padding:1px;'>M</div>", "") & strSurgeryName & "</td>")
                    sb.AppendLine("<td class='TableData'>" & dr1("RequestStatus") & "</td>")
                    ' This cell is written only when the header also has the Assessment Status
                    ' column.
                    If AssessmentEnabled = "Y" Then
                        sb.AppendLine("<td class='TableData'>" & dr1("Assessmentstatus").ToString() & "</td>")
                    End If

                    ' Remarks are encoded before line breaks become <br />. CRLF is replaced
                    ' first, so each line break gives one tag.
                    If Not IsDBNull(dr1("Remarks")) Then
                        sb.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(dr1("Remarks").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & "</td>")
                    Else
                        sb.AppendLine("<td class='TableData'></td>")
                    End If
                    sb.AppendLine("</tr>")

                    ' A non-empty PreOperativeInstruct adds an extra row under the request. Its
                    ' first cell is left empty and the encoded instructions span the rest of the
                    ' row.
                    If dr1("PreOperativeInstruct").ToString() <> "" Then
                        sb.AppendLine("</tr>")
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td></td>")
                        sb.AppendLine("<td colspan='7'><label class='clsPreopHead' style='text-decoration: underline;  font-weight: bold;'>Pre Operative Instructions</label><br/>")
                        sb.AppendLine("" & HttpUtility.HtmlEncode(dr1("PreOperativeInstruct").ToString()) & "</td>")
                        sb.AppendLine("</tr>")
                    End If

                    ' Only the value "Y" adds the anticoagulant row, which lists the medicines and
                    ' the number of days to stop them before surgery. Null becomes an empty string
                    ' through ToString, so it adds nothing.
                    If dr1("Prc_Anticoagmedication").ToString() = "Y" Then
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td></td>")
                        sb.AppendLine("<td colspan='7'><label class='clsAntiCoagHead' style='text-decoration: underline;  font-weight: bold;'>Anticoagulant use : </label>Yes<br/>")
                        sb.AppendLine("<label class='clsAntiMedHead' style='text-decoration: underline;  font-weight: bold;'>Medicine Name</label><br/> " & HttpUtility.HtmlEncode(dr1("Prc_Medicines").ToString()) & "<br />")
                        sb.AppendLine("<label class='clsAntiDaysHead' >Stop medicine before surgery " & HttpUtility.HtmlEncode(dr1("Prn_Stopmedicinedays").ToString()) & " Days</label></td>")
                        sb.AppendLine("</tr>")

                    End If

                Next

                sb.AppendLine("</table>")
                sb.AppendLine("</div>")
                sb.AppendLine("</div></div>")

            End If

            ' Empty when the patient has no surgery requests, so the caller shows no panel.
            Return sb.ToString()
        Catch Exp As Exception
            Dim gn As New GenFunction
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & Exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Exp, "", "")
            Return ""
        End Try
    End Function
#End Region

End Class
