Imports System.Data
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Text
Imports System.Globalization
Imports System.Data.SqlClient
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Core.Constants
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core.DoctorDesk
Imports Cylaza.Mediware.CAS.Core.WorkSheetDto
Imports System.Web.Services
Imports System.Linq

Partial Class EMR_TreatmentBoard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Web method that page script calls with a key/value dictionary. It returns an HTML fragment
    ''' with one dashboard card for each EDC_REPKEY group of composite-exam rows of the requested
    ''' type. The dictionary indexer throws when a key such as PtNo, RowCount or edntype is missing,
    ''' and the Catch block then returns an empty string.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadOtherExam(paramData As Dictionary(Of String, String)) As String
        Try
            Dim objEMRItemBLL As New EMRItemBLL
            Dim objds As New DataSet
            Dim dtOpNotes As New DataTable
            Dim sb As New System.Text.StringBuilder
            Dim genFun As New GenFunction
            Dim strView As String = ""

            Dim strPT_NO As String = paramData("PtNo")
            Dim strVISIT_NO As String = paramData("VisitNo")
            Dim strDO_CODE As String = paramData("DoCode")
            Dim strMultiVitals As String = paramData("MultiVitals")
            Dim strMyData As String = paramData("Mydata")
            Dim strExpandMode As String = paramData("ExpandMode")
            Dim intRowCount As Integer = 0
            Dim strHeading As String = ""
            ' RowCount must convert to an integer. If CInt fails, the Catch block runs and the
            ' caller gets "". The value is passed as the last argument of LoadCompExam.
            Dim intTotal As Integer = CInt(paramData("RowCount"))

            ' This value goes into the Select filter below without quotes, so it is compared to
            ' COMPEXAMTYPE as a numeric literal. For example, "3" gives the filter "COMPEXAMTYPE
            ' =3".
            Dim strEDCType As String = paramData("edntype")

            Dim idAvailable As Boolean = False
            Dim strDate As String = ""
            Dim strVisit As String = ""
            Dim strVitals As String = ""
            Dim objDoctorSettingsDTO As New DoctorSettingsDto
            Dim objHospDto As New HospitalSettingsDto
            Dim objSettingBAL As New SettingsBLL
            Dim objOPCons As New OpConsultBLL

            Dim strDeptCode As String = ""

            ' Only when Mydata is "Y" is the doctor's department read. It later narrows the rows
            ' to that department. Otherwise strDeptCode stays "" and rows from every department
            ' are kept.
            If strMyData = "Y" Then
                objDoctorSettingsDTO = objSettingBAL.GetDoctorSettings(paramData("DoCode"))
                objHospDto = objSettingBAL.GetHospitalSettings()
                If strMyData = "Y" Then
                    strDeptCode = objDoctorSettingsDTO.DepartmentCode
                End If
            End If

            Dim dtall As New DataTable
            ' dtColl starts with no rows. If nothing matches the exam type, it stays empty, the
            ' row check below fails and the method returns "".
            Dim dtColl As New DataTable

            Dim sbOthExam As New StringBuilder
            Dim strDoneDate As String = ""

            '============================================================

            dtall = objEMRItemBLL.LoadCompExam(0, Nothing, strPT_NO, "", "", "Y", intTotal)
            ' With no composite-exam rows for the patient, nothing is built and the method returns
            ' an empty string.
            If dtall.Rows.Count > 0 Then
                Dim strCompExamType As String = ""

                ' Sorting by EDC_REPKEY keeps each report key's rows next to each other, and the
                ' group-closing count below depends on that. The Length test comes first because
                ' CopyToDataTable throws on an empty row array.
                If dtall.Select("COMPEXAMTYPE =" & strEDCType & "", "EDC_REPKEY").Length > 0 Then
                    dtColl = dtall.Select("COMPEXAMTYPE=" & strEDCType & "", "EDC_REPKEY").CopyToDataTable
                    If strDeptCode <> "" Then
                        ' When the department has no matching rows, the table is cleared rather
                        ' than falling back to all departments. So a doctor sees nothing instead
                        ' of other departments' exams.
                        If dtColl.Select("DP_CODE='" & strDeptCode & "'", "EDC_REPKEY").Length > 0 Then
                            dtColl = dtColl.Select("DP_CODE='" & strDeptCode & "'", "EDC_REPKEY").CopyToDataTable
                        Else
                            dtColl.Clear()
                        End If
                    End If
                End If

                If dtColl.Rows.Count > 0 Then
                    ' Loop state is shared across rows. intChkCount counts rows seen in the
                    ' current EDC_REPKEY group. dblOpdNo holds the Opn_key of the last displayed
                    ' row. blnGroupDone marks that a card was just closed. All start at 0 or
                    ' False.
                    Dim intChkCount As Integer
                    Dim dblOpdNo As Double
                    Dim blnGroupDone As Boolean
                    For Each row As DataRow In dtColl.Rows
                        intChkCount = intChkCount + 1
                        ' Only rows with remarks or a positive Period produce a table row. Every
                        ' row still counts toward intChkCount, so the group closes after its true
                        ' last row.
                        If row("REMARKS").ToString.Trim.Length > 0 Or Val(row("Period")) > 0 Then
                            strDoneDate = ""
                            ' A date is printed only when Opn_key changes from the last displayed
                            ' row, or when a new group starts. For example, displayed Opn_keys 5,
                            ' 5, 7 put a date on the first and third rows only.
                            If dblOpdNo <> Val(row("Opn_key")) Or blnGroupDone = True Then
                                strDoneDate = genFun.GetDateString(row("VSD_DATE"), "dd/MM/yyyy")
                            End If
                            blnGroupDone = False
                            sbOthExam.AppendLine("<tr>")
                            ' A row that starts a new date gets a top border and the bold date.
                            ' Continuation rows get an empty, borderless date cell, so rows of one
                            ' visit read as a block.
                            If strDoneDate <> "" Then
                                sbOthExam.AppendLine("<td  style='width:15%;font-weight:bold;vertical-align: top;border-top: 1px solid #DDD9D9;'><b class='subColortd' style='margin-top: 1px;padding: 8px; width: 100%; display: inline-block; box-sizing: border-box;'>" + strDoneDate + "</b></td>")
                                sbOthExam.AppendLine("<td style='width:85%;border-top: 1px solid #DDD9D9;'>")
                            Else
                                sbOthExam.AppendLine("<td  style='width:15%;font-weight:bold;'></td>")
                                sbOthExam.AppendLine("<td style='width:85%;'>")
                            End If
                            sbOthExam.AppendLine("<div class='divArticle'>")
                            ' Text is HTML-encoded before newlines become <br /> tags, so the tags
                            ' survive while stored text cannot add markup. vbCrLf is replaced
                            ' before vbCr and vbLf so that one CRLF gives one break, not two. With
                            ' Period 3, the suffix reads "(3 " plus the GetPeriodType text and
                            ' ")". Val gives 0 for non-numeric values, so no suffix appears.
                            sbOthExam.AppendLine("<b>" + HttpUtility.HtmlEncode(row("DESCRIPTION").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") + " " & IIf(Val(row("Period")) > 0, "(" & row("Period") & " " & objOPCons.GetPeriodType(row("PERIODTYPE")) & ")", "") & "</b>")
                            If row("REMARKS").ToString.Trim.Length > 0 Then
                                sbOthExam.Append(" : ")
                            End If
                            sbOthExam.AppendLine(HttpUtility.HtmlEncode(row("REMARKS").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") + "</div>")

                            sbOthExam.AppendLine("</td></tr>")
                            ' dblOpdNo is updated only for displayed rows. Hidden rows therefore
                            ' do not affect whether the next date is shown.
                            dblOpdNo = Val(row("Opn_key"))

                            ' A card closes when the number of rows processed equals the group's
                            ' size. For example, a key with three rows closes after its third row.
                            ' This needs the rows sorted by EDC_REPKEY.
                            If intChkCount = dtColl.Select("EDC_REPKEY='" & row("EDC_REPKEY") & "'").Length Then
                                ' The card's data-count is the group's full row count, hidden rows
                                ' included. ExpandMode "Y" chooses the W98 width class, and any
                                ' other value chooses W60.
                                sb.AppendLine("<div id='div" & row("COMPEXAMTYPE") & "'><div id='divOtherExam' class='TSDashBoard " & IIf(strExpandMode = "Y", "W98", "W60") & " LGBorder ' data-edntype='" & row("COMPEXAMTYPE") & "'  data-count='" & dtColl.Select("EDC_REPKEY='" & row("EDC_REPKEY") & "'").Length & "'>")
                                sb.AppendLine("<h4>" + row("EDC_REPKEY").ToString.ToUpper + "<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                                sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                                sb.AppendLine("<table style='width:100%' class='FS12 TableDataHover' cellspacing='0' cellpadding='0'>")
                                sb.AppendLine(sbOthExam.ToString)
                                sb.AppendLine("</table>")
                                sb.AppendLine("</div>")
                                sb.AppendLine("</div></div>")
                                ' Resetting here lets the next group's rows build a fresh table.
                                ' blnGroupDone forces the next displayed row to show its date even
                                ' if its Opn_key matches.
                                sbOthExam.Clear()
                                intChkCount = 0
                                strDoneDate = ""
                                blnGroupDone = True
                            End If
                        ElseIf intChkCount > 0 And intChkCount = dtColl.Select("EDC_REPKEY='" & row("EDC_REPKEY") & "'").Length Then
                            sb.AppendLine("<div id='div" & row("COMPEXAMTYPE") & "'><div id='divOtherExam' class='TSDashBoard " & IIf(strExpandMode = "Y", "W98", "W60") & " LGBorder ' data-edntype='" & row("COMPEXAMTYPE") & "'  data-count='" & dtColl.Select("EDC_REPKEY='" & row("EDC_REPKEY") & "'").Length & "'>")
                            sb.AppendLine("<h4>" + row("EDC_REPKEY").ToString.ToUpper + "<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                            sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                            sb.AppendLine("<table style='width:100%' class='FS12 TableDataHover' cellspacing='0' cellpadding='0'>")

                            sb.AppendLine(sbOthExam.ToString)
                            sb.AppendLine("</table>")
                            sb.AppendLine("</div>")
                            sb.AppendLine("</div></div>")
                            sbOthExam.Clear()
                            intChkCount = 0
                            strDoneDate = ""
                            blnGroupDone = True
                        End If
                    Next
                End If

                dtColl.Clear()
            End If

            '============================================================

            Return sb.ToString

        Catch ex As Exception
            ' Every failure is logged with the method name, the message and the request URL. The
            ' caller receives "" rather than an error response.
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Web method returning a single "OPERATION NOTES" card that lists the patient's surgeries,
    ''' newest first. It expects the same dictionary keys as LoadOtherExam, so a missing key or a
    ''' non-integer RowCount yields "". Only PtNo is passed to GetSurgeryDetails.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadOperationNotes(paramData As Dictionary(Of String, String)) As String
        Try
            Dim objtreatmentBoardBLL As New TreatmentBoardBLL
            Dim objds As New DataSet
            Dim dtOpNotes As New DataTable
            Dim sbResult As New System.Text.StringBuilder
            Dim genFun As New GenFunction
            Dim strDoctorCode As String = ""

            Dim strPT_NO As String = paramData("PtNo")
            Dim strVISIT_NO As String = paramData("VisitNo")
            Dim strDO_CODE As String = paramData("DoCode")
            Dim strMultiVitals As String = paramData("MultiVitals")
            Dim strMyData As String = paramData("Mydata")
            Dim strExpandMode As String = paramData("ExpandMode")
            Dim intRowCount As Integer = 0
            Dim strHeading As String = ""
            Dim intTotal As Integer = CInt(paramData("RowCount"))

            Dim idAvailable As Boolean = False
            Dim strDate As String = ""

            If strMyData = "Y" Then
                strDoctorCode = strDO_CODE
            End If

            Dim sb As New System.Text.StringBuilder

            Dim dtSumOpNotes As New DataTable
            Dim objClinicalSummaryBLL As New ClinicalSummaryBLL
            dtSumOpNotes = objClinicalSummaryBLL.GetSurgeryDetails("", strPT_NO, "", "", Nothing)

            Dim intCount As Integer = 0
            ' With no surgery rows, no card markup is written and the method returns an empty
            ' string.
            If dtSumOpNotes.Rows.Count > 0 Then
                If dtSumOpNotes.Rows.Count > 0 Then
                    ' These opening tags are matched by the single closing append after the loop.
                    sb.AppendLine("<div id='divsumOperNotes'><div  id='divOperNotes' class='TSDashBoard SixtyPerW LGBorder  W98' >")
                    sb.AppendLine("<h4>OPERATION NOTES <img src='../img/minimize16.png' class='DocMaximize FLR' data-value=""0""  title='Minimize View' /></h4>")
                    sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                    sb.AppendLine("<table class='TableData FS12 TableDataHover clsOPnoteSummary' style='width:100%;' cellspacing='0' cellpadding='5' style='width:100%;'>")
                End If
                Dim strCurrOpnote As String = ""
                Dim strSpeciality As String = ""
                Dim strOPMode As String = ""
                ' A note renders only when its OTNOTE_CODE differs from the previous row's code.
                ' Rows of one note therefore render once when they are adjacent in this date
                ' order.
                For Each dRow As DataRow In dtSumOpNotes.Select("", "OT_DATE desc")
                    ' intCount increases for every row, skipped ones included. It gives each
                    ' note's hidden detail rows a unique clsMoreshow class that its More.. link
                    ' points to. For example, rows for notes 10, 10 and 11 give note 10 the number
                    ' 1 and note 11 the number 3.
                    intCount = intCount + 1
                    strSpeciality = ""
                    strOPMode = ""
                    ''================Specialities=============================================
                    If strCurrOpnote <> dRow("OTNOTE_CODE").ToString Then
                        ' The code is compared as a number because it is unquoted. SP_NAME values
                        ' from all rows of the note are joined with ", ", for example "Ortho,
                        ' Neuro". A DBNull name adds an empty entry.
                        For Each drSP In dtSumOpNotes.Select("OTNOTE_CODE=" & dRow("OTNOTE_CODE") & "", "")
                            If strSpeciality <> "" Then
                                strSpeciality = strSpeciality & ", "
                            End If
                            strSpeciality = strSpeciality & IIf(IsDBNull(drSP("SP_NAME")), "", drSP("SP_NAME"))

                        Next

                        sb.AppendLine("<tr style='background-color: #ccd3d6;'>")
                        sb.AppendLine("<td style='width:15%;white-space:nowrap;'>Surgery Date</td>")

                        sb.AppendLine("<td style='width:1%;'>:</td>")
                        ' An "IP" badge marks admission surgeries. Any other OPIP value leaves
                        ' strOPMode empty.
                        If dRow("OPIP").ToString = "IP" Then
                            strOPMode = "<span style='display: inline-block; background-color: #795548; padding: 3px; font-weight: bold;color: white; border-radius: 5px;font-size: 11px;' title='Admission'>IP</span>"
                        End If

                        If Not IsDBNull(dRow("OT_DATE")) Then
                            ' The invariant culture keeps the dd/MM/yyyy output the same whatever
                            ' the server's culture is.
                            sb.AppendLine("<td  style='width:84%;'> " & CDate(dRow("OT_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & strOPMode & "")
                        Else
                            sb.AppendLine("<td  style='width:84%;'> ")
                        End If

                        If Not IsDBNull(dRow("OTENDTIME")) Then
                            ' The label appears only for a positive day count between OTENDTIME
                            ' and now. An end time that is now or later shows nothing.
                            Dim intDiff As Integer = DateDiff("D", dRow("OTENDTIME"), DateTime.Now)
                            If intDiff > 0 Then
                                sb.AppendLine("<label class='clssurgCompld' style='margin-left:20px;color: #a72d2d;font-style: italic;'>Surgery Completed days :</label>")
                                sb.AppendLine("<label class='clssurgCompldDays' style='color: #a72d2d;font-style: italic;'>" & intDiff & " Days</label>")
                            End If
                        End If

                        sb.AppendLine("</td></tr>")
                        ' The speciality row, like the rows marked clsMoreshow, stays hidden until
                        ' the More.. link is used.
                        If strSpeciality <> "" Then
                            sb.AppendLine("<tr class='clsMoreshow clsMoreshow" & intCount & "'>")
                            sb.AppendLine("<td>Speciality</td>")
                            sb.AppendLine("<td>:</td>")
                            sb.AppendLine("<td>" & strSpeciality & "</td>")
                            sb.AppendLine("</tr>")
                        End If

                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td>Surgery Name</td>")
                        sb.AppendLine("<td>:</td>")
                        ' Surgery Name is the only detail row without clsMoreshow, so it is always
                        ' visible. Its More.. div carries data-row so the client can reveal this
                        ' note's hidden rows.
                        sb.AppendLine("<td >" & IIf(IsDBNull(dRow("OPRPROCEDURE")), "", HttpUtility.HtmlEncode(dRow("OPRPROCEDURE").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "<div class='divMoreSurgery' data-row='" & intCount & "'>More..</div></td>")
                        sb.AppendLine("</tr>")

                        sb.AppendLine("<tr class='clsMoreshow clsMoreshow" & intCount & "'>")
                        sb.AppendLine("<td>Description</td>")
                        sb.AppendLine("<td>:</td>")
                        sb.AppendLine("<td >" & IIf(IsDBNull(dRow("DESC_PROC")), "", HttpUtility.HtmlEncode(dRow("DESC_PROC").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "</td>")
                        sb.AppendLine("</tr>")
                        ' Each optional field gets a row only when it is not DBNull. Inside that
                        ' check, the IIf always takes the encoding branch.
                        If Not IsDBNull(dRow("OPER_FINDINGS")) Then
                            sb.AppendLine("<tr class='clsMoreshow clsMoreshow" & intCount & "'>")
                            sb.AppendLine("<td>Operative findings</td>")
                            sb.AppendLine("<td>:</td>")
                            sb.AppendLine("<td >" & IIf(IsDBNull(dRow("OPER_FINDINGS")), "", HttpUtility.HtmlEncode(dRow("OPER_FINDINGS").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "</td>")
                            sb.AppendLine("</tr>")
                        End If
                        If Not IsDBNull(dRow("POSTOPER")) Then
                            sb.AppendLine("<tr  class='clsMoreshow clsMoreshow" & intCount & "'>")
                            sb.AppendLine("<td>Post Operative diagnosis</td>")
                            sb.AppendLine("<td>:</td>")
                            sb.AppendLine("<td >" & IIf(IsDBNull(dRow("POSTOPER")), "", HttpUtility.HtmlEncode(dRow("POSTOPER").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "</td>")
                            sb.AppendLine("</tr>")
                        End If
                        If Not IsDBNull(dRow("ONC_POSTOPINSTRUCTIONS")) Then
                            sb.AppendLine("<tr  class='clsMoreshow clsMoreshow" & intCount & "'>")
                            sb.AppendLine("<td>Post Operative instructions</td>")
                            sb.AppendLine("<td>:</td>")
                            sb.AppendLine("<td >" & IIf(IsDBNull(dRow("ONC_POSTOPINSTRUCTIONS")), "", HttpUtility.HtmlEncode(dRow("ONC_POSTOPINSTRUCTIONS").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "</td>")
                            sb.AppendLine("</tr>")
                        End If

                        strSpeciality = ""
                        Dim dtSavedImages As New DataTable
                        Dim objOpNotesBLL As New OperationNotesBLL
                        ' Saved images are fetched per note using the numeric OTNOTE_CODE.
                        dtSavedImages = objOpNotesBLL.GetSavedImages(Val(dRow("OTNOTE_CODE")), 0)
                        ' PtNo becomes a folder in the image path, so images are shown only when
                        ' it is a single path segment. A value such as "a/b" or ".." skips the
                        ' images. The AndAlso means the check runs only when images exist.
                        If dtSavedImages.Rows.Count > 0 AndAlso IsSinglePathSegment(strPT_NO) Then
                            Dim objHospDTO As New HospitalSettingsDto
                            Dim objSettBAL As New SettingsBLL
                            objHospDTO = objSettBAL.GetHospitalSettings

                            Dim strImageName As String = ""
                            ' The image table sits inside a clsMoreshow row, so it collapses
                            ' together with the note's other details.
                            sb.AppendLine("<tr  class='clsMoreshow clsMoreshow" & intCount & "'><td colspan='3'><table class='TableData FS11 ' style='width:100%;'>")
                            Dim intImgCount As Integer = 0
                            For Each drImage As DataRow In dtSavedImages.Rows
                                intImgCount = intImgCount + 1
                                sb.AppendLine("<tr>")
                                ' The path is built as WebImagePath/PtNo/Phy_DESC/FILENAME. The
                                ' value returned for it is placed directly into the img src
                                ' attribute.
                                strImageName = objHospDTO.WebImagePath & "/" & strPT_NO & "/" & drImage("Phy_DESC") & "/" & drImage("FILENAME")
                                sb.AppendLine("<td class='TableData'><img src='" & GetImageDataAsBase64(strImageName) & "' /></td>")
                                sb.AppendLine("</tr>")
                            Next
                            sb.AppendLine("</table></td></tr>")
                        End If
                    End If

                    ' Remembering the code after every row, rendered or not, is what lets the
                    ' check above skip adjacent duplicate rows.
                    strCurrOpnote = dRow("OTNOTE_CODE")

                Next

                sb.AppendLine("</table></div></div></div>")

                ' sbResult gets content only when rows existed. Otherwise the method returns an
                ' empty string.
                sbResult.Append(sb)

            End If

            Return sbResult.ToString

        Catch ex As Exception
            ' Same handling as LoadOtherExam: the error is logged with the method name and request
            ' URL, and "" is returned.
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the value can serve as exactly one file-name segment. Examples:
    ''' "12345" passes, while "..", "a/b" and "" fail.
    ''' </summary>
    Private Shared Function IsSinglePathSegment(value As String) As Boolean
        If String.IsNullOrEmpty(value) Then Return False
        ' Trimming dots rejects values made only of dots, such as "." and "..", which would refer
        ' to the current or parent folder. "a.." still passes.
        If value.Trim("."c).Length = 0 Then Return False
        ' Both separators are rejected explicitly, whatever GetInvalidFileNameChars contains on
        ' the host platform.
        If value.IndexOfAny(New Char() {"/"c, "\"c}) >= 0 Then Return False
        ' Any character the platform forbids in file names also fails the check.
        Return value.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
    End Function

End Class
