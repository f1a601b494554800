Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Services
Imports System.Web

Partial Public Class EMR_TreatmentBoard

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Looks up the first and last visit dates for the patient named by paramData("PtNo") and
    ''' returns them as text. RowStatus is "Y" when the lookup returned a row, and then
    ''' DateFrom/DateTo are also set; it is "N" when no row came back. On an exception the error is
    ''' logged and the dictionary is returned as far as it was filled, which can mean it has no
    ''' entries at all.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetVisitPeriod(paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)

        Dim objBL As New OpConsultBLL
        Dim strPtNo As String

        ' Both bounds start at the current date. A DBNull MinVisitDate or MaxVisitDate therefore
        ' still produces a date (today) instead of leaving the key out.
        Dim DateFrom As Date = Date.Now
        Dim DateTo As Date = Date.Now

        Dim dt As New DataTable
        ' This read sits outside the Try. If the PtNo key is absent, the exception goes to the
        ' caller without being logged.
        strPtNo = paramData("PtNo")
        Dim result As New Dictionary(Of String, String)
        Try
            dt = objBL.GetTotVisitPeriod(strPtNo)
            ' Only the first row of the result is read; any further rows are ignored.
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("MinVisitDate")) Then
                    DateFrom = dt.Rows(0)("MinVisitDate")
                End If
                If Not IsDBNull(dt.Rows(0)("MaxVisitDate")) Then
                    DateTo = dt.Rows(0)("MaxVisitDate")
                End If

                result.Add("RowStatus", "Y")
                ' The invariant culture keeps '/' as the separator and day-first order whatever
                ' the server culture is. For example, day 5 of month 3 is written as 05/03
                ' followed by the year.
                result.Add("DateFrom", DateFrom.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
                result.Add("DateTo", DateTo.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))

            Else
                result.Add("RowStatus", "N")


            End If
            Return result
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return result
        End Try

    End Function
    ''' <summary>
    ''' Runs on every request: GenFunction.CheckSession is called before anything else, so the
    ''' session check applies to both the first load and postbacks. The work inside the If below
    ''' happens only on the first load.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim GenFunc As New GenFunction
        GenFunc.CheckSession()
        If Not IsPostBack Then
            ' The MoreDetails request value is copied into a hidden field, which makes it
            ' available to client script after the page renders.
            hdnMoreDetails.Value = Request("MoreDetails")
            Dim objAllergiesBLL As New AllergiesBLL
            ' Both allergy repeaters are bound from the same patient number (pt_no) and the same
            ' second argument, 50. The only difference between the two calls is the kind code: "D"
            ' for the drug repeater and "X" for the other repeater.
            rptDrugAllergyHistory.DataSource = objAllergiesBLL.RetrieveAsDt(Request("pt_no"), 50, "D")
            rptDrugAllergyHistory.DataBind()
            rptOtherAllergyHistory.DataSource = objAllergiesBLL.RetrieveAsDt(Request("pt_no"), 50, "X")
            rptOtherAllergyHistory.DataBind()
        End If
        ' The Try block is empty, so this handler never logs anything. Any failure in the binding
        ' above propagates out of Page_Load.
        Try

        Catch ex As Exception

            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Builds the HTML fragment for the chief-complaints card. It loads the patient's
    ''' complaint/examination rows, narrows them to the doctor's department when Mydata is "Y", and
    ''' keeps only types 1 and 10. Each remaining row becomes one table row, and the visit date is
    ''' shown only on the first row of each visit. It returns an empty string when no row is
    ''' rendered, or when any step throws.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadComplaints(paramData As Dictionary(Of String, String)) As String

        Dim strPtNo, strVisitNo, strDoCode, strDeptCode, strMultiVital, strMydata As String
        Dim strDoctorCode As String
        Dim objBL As EMRItemBLL
        Dim dsitem As DataSet
        Dim dtitem, dtTop As DataTable
        Dim htmlStr As System.Text.StringBuilder
        Dim complaintHtml As System.Text.StringBuilder
        Dim objGen As GenFunction
        Dim opConsult As OpConsultBLL
        Dim objSettings As SettingsBLL
        Dim hosDto As HospitalSettingsDto
        Dim visitDate As String
        Dim TopCount As Integer
        Dim ExpandMode, UserName, lstOpkey As String
        Dim MultiVisit As Boolean
        Dim OpKey As Double
        Dim strDoName As String
        Dim iRecCount As Integer
        Dim strUserName As String

        Try
            objBL = New EMRItemBLL
            dsitem = New DataSet
            dtitem = New DataTable
            htmlStr = New Text.StringBuilder
            objGen = New GenFunction
            strDoctorCode = ""
            strPtNo = paramData("PtNo")
            strVisitNo = paramData("VisitNo")
            strDoCode = paramData("DoCode")
            strMultiVital = paramData("MultiVitals")
            strMydata = paramData("Mydata")
            ExpandMode = paramData("ExpandMode")

            TopCount = 0
            lstOpkey = ""
            ' RowCount arrives as text and is converted implicitly to Integer. A non-numeric value
            ' throws, is caught below, and the method returns "".
            iRecCount = paramData("RowCount")
            MultiVisit = False
            UserName = ""
            strDoName = ""
            strUserName = ""
            If strMydata = "Y" Then
                strDoctorCode = strDoCode
            End If
            hosDto = New HospitalSettingsDto
            objSettings = New SettingsBLL

            opConsult = New OpConsultBLL
            dtitem = New DataTable
            dtTop = New DataTable
            complaintHtml = New Text.StringBuilder
            visitDate = ""


            Dim dcDto As DoctorSettingsDto = New DoctorSettingsDto
            strDeptCode = ""
            ' Doctor settings come from the session's DoCode, not from paramData("DoCode"). The
            ' department filter therefore follows the logged-in user.
            dcDto = objSettings.GetDoctorSettings(Web.HttpContext.Current.Session("DoCode"))
            If strMydata = "Y" Then
                ' strDeptCode stays "" unless Mydata is "Y", and an empty department skips the
                ' filter below entirely.
                strDeptCode = dcDto.DepartmentCode
            End If
            ' Among the LoadCompExam arguments, only the patient number and the row count vary per
            ' request.
            dtitem = objBL.LoadCompExam(0, Nothing, strPtNo, "", "", "Y", iRecCount)
            If strDeptCode <> "" Then
                ' The filter also sorts by OPN_KEY descending, then ORDERSLNO and DESCRIPTION.
                ' This keeps the rows of one visit adjacent, which the date-grouping loop depends
                ' on. CopyToDataTable throws on an empty row array, hence the Length check. When
                ' nothing matches, the table is cleared so nothing is rendered.
                If dtitem.Select("DP_CODE='" & strDeptCode & "'", "OPN_KEY DESC,ORDERSLNO,DESCRIPTION").Length > 0 Then
                    dtitem = dtitem.Select("DP_CODE='" & strDeptCode & "'", "OPN_KEY DESC,ORDERSLNO,DESCRIPTION").CopyToDataTable()
                Else

                    dtitem.Clear()
                End If
            End If

            If dtitem.Rows.Count > 0 Then
                lstOpkey = ""
                ' Types 1 and 10 are kept. If none match, dtTop stays the empty table created
                ' earlier and the loop is skipped.
                If dtitem.Select("COMPEXAMTYPE  in (1,10)").Length > 0 Then
                    dtTop = dtitem.Select("COMPEXAMTYPE  in (1,10)").CopyToDataTable()
                End If
                If dtTop.Rows.Count > 0 Then
                    lstOpkey = dtTop.Rows(0).Item("EDC_REPKEY").ToString.ToUpper
                    For Each dr As DataRow In dtTop.Rows
                        visitDate = ""
                        ' OpKey starts at 0, so the first row gets a date unless its Opn_key
                        ' evaluates to 0. Example: keys 7, 7, 5 put dates on rows 1 and 3 only.
                        ' Val turns a non-numeric key into 0.
                        If OpKey <> Val(dr("Opn_key")) Then
                            visitDate = objGen.GetDateString(dr("VSD_DATE"), "dd/MM/yyyy")
                        End If
                        complaintHtml.AppendLine("<tr>")
                        If visitDate <> "" Then
                            complaintHtml.AppendLine("<td  style='width:15%;font-weight:bold;'><b class='subColortd' style='padding: 8px; width: 100%; display: inline-block; box-sizing: border-box;'>" & visitDate & "</b></td>")
                        Else
                            complaintHtml.AppendLine("<td  style='width:15%;font-weight:bold;'></td>")

                        End If

                        complaintHtml.AppendLine("<td style='width:85%;'>")
                        ' The description is HTML-encoded first and only then has its line breaks
                        ' turned into <br />, so the tags are not encoded. CrLf is replaced before
                        ' lone Cr or Lf so that one pair yields a single break. The period suffix
                        ' appears only when Val(Period) > 0: for example, Period 3 gives "(3 "
                        ' plus the GetPeriodType text and ")". IIf evaluates both branches, so
                        ' GetPeriodType runs for every row.
                        complaintHtml.AppendLine("<div class='divArticle'><b>" & HttpUtility.HtmlEncode(dr("DESCRIPTION").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & " " & IIf(Val(dr("Period")) > 0, "(" & HttpUtility.HtmlEncode(dr("Period").ToString) & " " & opConsult.GetPeriodType(dr("PERIODTYPE")) & ")", "") & "</b>")
                        ' The " : " separator is written only when the trimmed remarks are
                        ' non-empty, so a blank remark leaves no dangling colon.
                        If dr("REMARKS").ToString.Trim.Length > 0 Then
                            complaintHtml.Append(" : ")
                        End If
                        ' Remarks receive the same encode-then-break treatment as the description.
                        complaintHtml.AppendLine(HttpUtility.HtmlEncode(dr("REMARKS").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & "</div>")
                        complaintHtml.AppendLine("</td></tr>")
                        OpKey = Val(dr("Opn_key"))


                    Next
                    ' The user and doctor names are taken from the first filtered row only, and
                    ' are left as "" when that row holds DBNull.
                    If Not IsDBNull(dtTop.Rows(0).Item("username")) Then
                        strUserName = dtTop.Rows(0).Item("username")
                    End If
                    If Not IsDBNull(dtTop.Rows(0).Item("doc_name")) Then
                        strDoName = dtTop.Rows(0).Item("doc_name")
                    End If


                End If

                dtTop.Clear()

                ' The card wrapper is emitted only when at least one row was rendered. ExpandMode
                ' "Y" selects the W98 width class; any other value selects ThirtyPerW.
                If complaintHtml.Length > 0 Then
                    htmlStr.AppendLine("<div id='divComplaint' class='TSDashBoard " & IIf(ExpandMode = "Y", "W98", "ThirtyPerW") & " LGBorder  clsChiefComplaint'>")


                    ' The maximize image carries the DocMaximize class and data-value="0", which
                    ' client script uses to toggle the card.
                    htmlStr.AppendLine("<h4 style='height:13px;'>CHIEF COMPLAINTS<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                    htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    htmlStr.AppendLine("<table style='width:100%' class='FS12 TableDataHover' cellspacing='0' cellpadding='0'>")
                    htmlStr.AppendLine(complaintHtml.ToString)
                    htmlStr.AppendLine("</table>")
                    htmlStr.AppendLine("</div>")
                    complaintHtml.Clear()
                    htmlStr.AppendLine("</div>")

                End If
                dtTop.Clear()


            End If

            ' Returns "" when there were no rows or the department filter removed them all.
            Return htmlStr.ToString
        Catch ex As Exception
            Dim objGenErr As New GenFunction
            objGenErr.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Builds the history-of-complaints card in the same row layout as LoadComplaints, but with
    ''' several differences. It loads with 2 as the second LoadCompExam argument and keeps only
    ''' type-2 rows. It applies no department filter and uses a fixed ThirtyPerW width. It returns
    ''' "" when nothing is rendered or on any exception.
    ''' </summary>
    <WebMethod()>
    Public Shared Function HistoryofComplaints(paramData As Dictionary(Of String, String)) As String

        Dim strPtNo, strVisitNo, strDoCode, strMultiVital, strMydata As String
        Dim strDoctorCode As String
        Dim objBL As EMRItemBLL
        Dim dsitem As DataSet
        Dim dtitem, dtTop As DataTable
        Dim htmlStr As System.Text.StringBuilder
        Dim complaintHtml As System.Text.StringBuilder
        Dim objGen As GenFunction
        Dim opConsult As OpConsultBLL
        Dim objSettings As SettingsBLL
        Dim hosDto As HospitalSettingsDto
        Dim visitDate As String
        Dim TopCount As Integer
        Dim ExpandMode, UserName, lstOpkey As String
        Dim MultiVisit As Boolean
        Dim OpKey As Double
        Dim strDoName As String
        Dim iRecCount As Integer
        Dim strUserName As String

        Try
            objBL = New EMRItemBLL
            dsitem = New DataSet
            dtitem = New DataTable
            htmlStr = New Text.StringBuilder
            objGen = New GenFunction
            strDoctorCode = ""
            strPtNo = paramData("PtNo")
            strVisitNo = paramData("VisitNo")
            strDoCode = paramData("DoCode")
            strMultiVital = paramData("MultiVitals")
            strMydata = paramData("Mydata")
            ExpandMode = paramData("ExpandMode")

            TopCount = 0
            lstOpkey = ""
            ' A non-numeric RowCount throws here and ends in the catch, which returns "".
            iRecCount = paramData("RowCount")
            MultiVisit = False
            UserName = ""
            strDoName = ""
            strUserName = ""
            If strMydata = "Y" Then
                strDoctorCode = strDoCode
            End If
            hosDto = New HospitalSettingsDto
            objSettings = New SettingsBLL

            opConsult = New OpConsultBLL
            dtitem = New DataTable
            dtTop = New DataTable
            complaintHtml = New Text.StringBuilder
            visitDate = ""


            ' Unlike LoadComplaints, the item type is passed to the loader as well as filtered
            ' afterwards.
            dtitem = objBL.LoadCompExam(0, 2, strPtNo, "", "", "Y", iRecCount)
            If dtitem.Rows.Count > 0 Then
                ' The Length guard is needed because CopyToDataTable throws on an empty selection.
                If dtitem.Select("COMPEXAMTYPE = 2").Length > 0 Then
                    dtTop = dtitem.Select("COMPEXAMTYPE = 2").CopyToDataTable()
                End If
                If dtTop.Rows.Count > 0 Then
                    For Each dr As DataRow In dtTop.Rows
                        visitDate = ""
                        ' OpKey starts at 0, so the date cell is filled on the first row and again
                        ' whenever Opn_key changes from the previous row. Rows of one visit must
                        ' therefore arrive together.
                        If OpKey <> Val(dr("Opn_key")) Then
                            visitDate = objGen.GetDateString(dr("VSD_DATE"), "dd/MM/yyyy")
                        End If
                        complaintHtml.AppendLine("<tr>")
                        If visitDate <> "" Then
                            complaintHtml.AppendLine("<td  style='width:15%;font-weight:bold;'><b class='subColortd' style='padding: 8px; width: 100%; display: inline-block; box-sizing: border-box;'>" & visitDate & "</b></td>")
                        Else
                            complaintHtml.AppendLine("<td  style='width:15%;font-weight:bold;'></td>")

                        End If
                        complaintHtml.AppendLine("<td style='width:85%;'>")


                        ' The description's line breaks become <br /> after encoding, with CrLf
                        ' handled first so a pair yields one break.
                        complaintHtml.AppendLine("<div class='divArticle'><b>" & HttpUtility.HtmlEncode(dr("DESCRIPTION").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & "</b>")
                        If dr("REMARKS").ToString.Trim.Length > 0 Then
                            complaintHtml.Append(" : ")
                        End If
                        ' Here the remarks are only encoded, so any line breaks in them stay as
                        ' plain whitespace in the HTML.
                        complaintHtml.AppendLine(HttpUtility.HtmlEncode(dr("REMARKS").ToString) & "</div>")
                        complaintHtml.AppendLine("</td></tr>")
                        OpKey = Val(dr("Opn_key"))


                    Next
                    If Not IsDBNull(dtTop.Rows(0).Item("username")) Then
                        strUserName = dtTop.Rows(0).Item("username")
                    End If
                    If Not IsDBNull(dtTop.Rows(0).Item("doc_name")) Then
                        strDoName = dtTop.Rows(0).Item("doc_name")
                    End If


                End If

                ' The wrapper, header and table are written only when some row was rendered;
                ' otherwise the method returns "".
                If complaintHtml.Length > 0 Then
                    htmlStr.AppendLine("<div id='divComplaintHist' class='TSDashBoard ThirtyPerW LGBorder '>")
                    htmlStr.AppendLine("<h4>HISTORY OF COMPLAINTS<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                    htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    htmlStr.AppendLine("<table style='width:100%' class='FS12 TableDataHover' cellspacing='0' cellpadding='0'>")
                    htmlStr.AppendLine(complaintHtml.ToString)
                    htmlStr.AppendLine("</table>")
                    htmlStr.AppendLine("</div>")
                    htmlStr.AppendLine("</div>")
                    complaintHtml.Clear()
                End If

            End If

            Return htmlStr.ToString
        Catch ex As Exception
            Dim objGenErr As New GenFunction
            objGenErr.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Builds the review-of-systems card from type-5 rows in the same layout as the other complaint
    ''' cards. It also loads hospital settings, and when ShowUserLog is on, a "For"/"Entered by"
    ''' footer is added from the first row's names. It returns "" when nothing is rendered or on any
    ''' exception.
    ''' </summary>
    <WebMethod()>
    Public Shared Function ReviewofSymptoms(paramData As Dictionary(Of String, String)) As String

        Dim strPtNo, strVisitNo, strDoCode, strMultiVital, strMydata As String
        Dim strDoctorCode As String
        Dim objBL As EMRItemBLL
        Dim dsitem As DataSet
        Dim dtitem, dtTop As DataTable
        Dim htmlStr As System.Text.StringBuilder
        Dim complaintHtml As System.Text.StringBuilder
        Dim objGen As GenFunction
        Dim opConsult As OpConsultBLL
        Dim objSettings As SettingsBLL
        Dim hosDto As HospitalSettingsDto
        Dim visitDate As String
        Dim TopCount As Integer
        Dim ExpandMode, UserName, lstOpkey As String
        Dim MultiVisit As Boolean
        Dim OpKey As Double
        Dim strDoName As String
        Dim iRecCount As Integer
        Dim strUserName As String

        Try
            objBL = New EMRItemBLL
            dsitem = New DataSet
            dtitem = New DataTable
            htmlStr = New Text.StringBuilder
            objGen = New GenFunction
            strDoctorCode = ""
            strPtNo = paramData("PtNo")
            strVisitNo = paramData("VisitNo")
            strDoCode = paramData("DoCode")
            strMultiVital = paramData("MultiVitals")
            strMydata = paramData("Mydata")
            ExpandMode = paramData("ExpandMode")

            TopCount = 0
            lstOpkey = ""
            iRecCount = paramData("RowCount")
            MultiVisit = False
            UserName = ""
            strDoName = ""
            strUserName = ""
            If strMydata = "Y" Then
                strDoctorCode = strDoCode
            End If
            objSettings = New SettingsBLL
            ' Hospital settings are actually fetched here, because ShowUserLog decides whether the
            ' footer below is written.
            hosDto = objSettings.GetHospitalSettings()

            opConsult = New OpConsultBLL
            dtitem = New DataTable
            dtTop = New DataTable
            complaintHtml = New Text.StringBuilder
            visitDate = ""


            ' The item type 5 is passed to the loader and filtered again after loading.
            dtitem = objBL.LoadCompExam(0, 5, strPtNo, "", "", "Y", iRecCount)
            If dtitem.Rows.Count > 0 Then
                If dtitem.Select("COMPEXAMTYPE = 5").Length > 0 Then
                    dtTop = dtitem.Select("COMPEXAMTYPE = 5").CopyToDataTable()
                End If
                If dtTop.Rows.Count > 0 Then
                    For Each dr As DataRow In dtTop.Rows
                        visitDate = ""
                        ' The date appears on the first row and on each change of Opn_key. OpKey
                        ' begins at 0 for every call because it is a local variable.
                        If OpKey <> Val(dr("Opn_key")) Then
                            visitDate = objGen.GetDateString(dr("VSD_DATE"), "dd/MM/yyyy")
                        End If
                        complaintHtml.AppendLine("<tr>")
                        If visitDate <> "" Then
                            complaintHtml.AppendLine("<td  style='width:15%;font-weight:bold;'><b class='subColortd' style='padding: 8px; width: 100%; display: inline-block; box-sizing: border-box;'>" & visitDate & "</b></td>")
                        Else
                            complaintHtml.AppendLine("<td  style='width:15%;font-weight:bold;'></td>")

                        End If
                        complaintHtml.AppendLine("<td style='width:85%;'>")


                        complaintHtml.AppendLine("<div class='divArticle'><b>" & HttpUtility.HtmlEncode(dr("DESCRIPTION").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & "</b>")
                        If dr("REMARKS").ToString.Trim.Length > 0 Then
                            complaintHtml.Append(" : ")
                        End If
                        ' Remarks are encoded without line-break conversion, unlike the
                        ' description above them.
                        complaintHtml.AppendLine(HttpUtility.HtmlEncode(dr("REMARKS").ToString) & "</div>")
                        complaintHtml.AppendLine("</td></tr>")
                        OpKey = Val(dr("Opn_key"))


                    Next
                    ' Only the first type-5 row supplies the names used in the footer.
                    If Not IsDBNull(dtTop.Rows(0).Item("username")) Then
                        strUserName = dtTop.Rows(0).Item("username")
                    End If
                    If Not IsDBNull(dtTop.Rows(0).Item("doc_name")) Then
                        strDoName = dtTop.Rows(0).Item("doc_name")
                    End If


                End If

                If complaintHtml.Length > 0 Then
                    htmlStr.AppendLine("<div id='divReview' class='TSDashBoard ThirtyPerW LGBorder '>")
                    htmlStr.AppendLine("<h4>REVIEW OF SYSTEMS<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                    htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    htmlStr.AppendLine("<table style='width:100%' cellpadding='0' cellspacing='0'>")
                    htmlStr.AppendLine(complaintHtml.ToString)
                    htmlStr.AppendLine("</table>")
                    htmlStr.AppendLine("</div>")

                    ' The footer div is opened and closed under the same condition, at least one
                    ' name being non-empty, which keeps the markup balanced. Each name is
                    ' proper-cased and then encoded: "ALPHA BETA" becomes "Alpha Beta". A doctor
                    ' name is followed by <br /> so that "Entered by" starts on its own line.
                    If hosDto.ShowUserLog Then
                        If Not (strDoName = "" And strUserName = "") Then
                            htmlStr.AppendLine("<div  class='clsUsername' style='float: right;'>")
                        End If
                        If strDoName <> "" Then
                            htmlStr.AppendLine(" For " & HttpUtility.HtmlEncode(StrConv(strDoName, VbStrConv.ProperCase)))
                            htmlStr.AppendLine(" <br />")
                        End If
                        If strUserName <> "" Then
                            htmlStr.AppendLine(" Entered by :" & HttpUtility.HtmlEncode(StrConv(strUserName, VbStrConv.ProperCase)))
                        End If
                        If Not (strDoName = "" And strUserName = "") Then
                            htmlStr.AppendLine("</div>")
                        End If
                    End If

                    ' This closes divReview after the footer, so the footer sits inside the card.
                    htmlStr.AppendLine("</div>")
                    complaintHtml.Clear()
                End If

            End If

            Return htmlStr.ToString
        Catch ex As Exception
            Dim objGenErr As New GenFunction
            objGenErr.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try

    End Function


End Class
