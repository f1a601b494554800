' Builds read-only HTML panels for a patient's treatment board, one page method per clinical
' section: physical examination, past medical history, social history and past surgical history.
' Each shared method reads its arguments from the posted dictionary and calls
' EMRItemBLL.LoadCompExam with its own numeric type code. It keeps only rows of that type and
' renders one table row per item, printing a date only where a new entry begins. The rows are
' wrapped in a titled dashboard div. The methods share no state and need no call order, and each
' returns an empty string when there is nothing to show or when anything throws.
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports System.Web
Imports Cylaza.Mediware.CAS.Web
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Services
Imports System.Web.Script.Services
Partial Class EMR_TreatmentBoard
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Returns the physical examination panel as an HTML string. Rows are built into
    ''' sbTreatmentBoardDetails first, and the outer markup is added only if at least one row was
    ''' produced. When the ShowUserLog setting is on, a footer naming the doctor and the entering
    ''' user is added.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function PhysicalExam(paramData As Dictionary(Of String, String)) As String
        Try
            Dim objBll As EMRItemBLL = New EMRItemBLL()
            Dim ds As DataSet = New DataSet()
            Dim dtData As DataTable = New DataTable
            Dim sb As New System.Text.StringBuilder
            Dim GenFun As New GenFunction
            Dim strDoctorCode As String = ""

            ' Every key read here must be present in paramData. A missing key makes the Dictionary
            ' indexer throw KeyNotFoundException, which the Catch below turns into a logged error
            ' and an empty result. PtNo and RowCount are the values passed to the query.
            Dim PtNo As String = paramData("PtNo")
            Dim VisitNo As String = paramData("VisitNo")
            Dim DoCode As String = paramData("DoCode")
            Dim MultiVitals As String = paramData("MultiVitals")
            Dim Mydata As String = paramData("Mydata")
            Dim ExpandMode As String = paramData("ExpandMode")
            Dim RowCount As Integer = 0
            Dim IpNo As String = ""
            ' CInt throws on non-numeric text such as "abc", which also ends in the empty result.
            ' Decimal text is rounded, so "12.6" becomes 13.
            Dim introwcount As Integer = CInt(paramData("RowCount"))
            Dim blnFirstRow As Boolean = False
            Dim strRow As String = "",
                Username As String = "",
                Doctor_Name As String = ""
            If Mydata = "Y" Then strDoctorCode = DoCode

            Dim objSettingsBLL As SettingsBLL = New SettingsBLL
            ' Settings are loaded once per call. Only ShowUserLog is read from them, to decide
            ' whether the footer is written.
            Dim _HospitalSettings = objSettingsBLL.GetHospitalSettings()
            Dim objOpConsultBLL As OpConsultBLL = New OpConsultBLL

            Dim dt As DataTable = New DataTable
            Dim dt1 As DataTable = New DataTable
            Dim sbTreatmentBoardDetails As New System.Text.StringBuilder


            Dim Dateread As String = ""
            Dim prevOpnKey As Double
            'Physical examination
            dt = objBll.LoadCompExam(0, CStr(6), PtNo, "", "", "Y", introwcount)

            ' LoadCompExam is asked for type 6 rows, and the Select filter keeps only COMPEXAMTYPE
            ' = 6. Any other type that comes back is dropped before rendering.
            If dt.Rows.Count > 0 Then

                ' CopyToDataTable throws when given an empty array, so the filter is checked
                ' first. When nothing matches, dt1 keeps the empty table it was declared with, and
                ' the loop below is skipped.
                If dt.Select("COMPEXAMTYPE = 6").Length > 0 Then
                    dt1 = dt.Select("COMPEXAMTYPE = 6").CopyToDataTable()
                End If

                If dt1.Rows.Count > 0 Then
                    For Each dr As DataRow In dt1.Rows
                        Dateread = ""
                        ' A date is printed only when Opn_key differs from the previous row's, so
                        ' rows of one entry sit under a single date. This only groups correctly if
                        ' rows with the same key come back adjacent. prevOpnKey starts at 0, so the
                        ' first row gets a date unless its Opn_key reads as 0. Val also gives 0
                        ' for non-numeric text.
                        If Not prevOpnKey = Val(dr("Opn_key")) Then
                            ' The date is formatted day first as dd/MM/yyyy. Only the first row of
                            ' each Opn_key group reaches this line.
                            Dateread = GenFun.GetDateString(CDate(dr("VSD_DATE")), "dd/MM/yyyy")
                        End If

                        sbTreatmentBoardDetails.AppendLine("<tr>")
                        ' A row without a date still gets an empty first cell, so the 15%/85%
                        ' column layout stays aligned.
                        If Not Dateread = "" Then
                            sbTreatmentBoardDetails.AppendLine("<td  style='width:15%;font-weight:bold;'><b class='subColortd' style='padding: 8px; width: 100%; display: inline-block; box-sizing: border-box;'>" & Dateread & "</b></td>")
                        Else
                            sbTreatmentBoardDetails.AppendLine("<td  style='width:15%;font-weight:bold;'></td>")
                        End If
                        sbTreatmentBoardDetails.AppendLine("<td style='width:85%;'>")
                        ' The description is HTML-encoded before line breaks become <br /> tags,
                        ' so the tags are not escaped. CRLF is replaced first: for "a" CRLF "b"
                        ' this gives one break, whereas replacing CR first would leave a CR break
                        ' and then an LF break, two in all.
                        sbTreatmentBoardDetails.AppendLine("<div class='divArticle'><b>" & HttpUtility.HtmlEncode(dr("DESCRIPTION").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & "</b>")
                        ' The " : " separator is written only when the remarks hold more than
                        ' whitespace. The remarks are still appended, encoded, on the next line,
                        ' and their line breaks are not converted here.
                        If dr("REMARKS").ToString().Trim.Length > 0 Then sbTreatmentBoardDetails.Append(" : ")
                        sbTreatmentBoardDetails.AppendLine(HttpUtility.HtmlEncode(dr("REMARKS").ToString()) & "</div>")
                        sbTreatmentBoardDetails.AppendLine("</td></tr>")
                        ' The key is remembered after the row is written, so the next row is
                        ' compared against it. For Opn_key values 12, 12, 15, the first and third
                        ' rows get dates and the second gets a blank cell.
                        prevOpnKey = Val(dr("Opn_key"))
                    Next

                    ' The footer names come from the first filtered row only, whatever the later
                    ' rows hold.
                    If Not IsDBNull(dt1.Rows(0)("username")) Then
                        Username = CStr(dt1.Rows(0)("username"))
                    End If

                    Doctor_Name = CStr(dt1.Rows(0)("doc_name"))

                End If
                ' The panel markup is emitted only when at least one row was built. Otherwise sb
                ' stays empty and the method returns "", the same value it returns after an error.
                If sbTreatmentBoardDetails.Length > 0 Then
                    sb.AppendLine("<div id='divPhysicalExam' class='TSDashBoard ThirtyPerW LGBorder '>")
                    sb.AppendLine("<h4>PHYSICAL EXAMINATION<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                    sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    sb.AppendLine("<table style='width:100%' cellpadding='0' cellspacing='0'>")
                    sb.AppendLine(sbTreatmentBoardDetails.ToString)
                    sb.AppendLine("</table>")
                    sb.AppendLine("</div>")

                    ' The footer div is opened and closed under the same condition, doctor name or
                    ' user name non-empty, so the div tags stay balanced when both are empty.
                    If _HospitalSettings.ShowUserLog Then
                        If (Doctor_Name <> "") Or (Username <> "") Then
                            sb.AppendLine("<div  class='clsUsername' style='float: right;'>")
                        End If
                        If (Doctor_Name <> "") Then
                            ' StrConv with vbProperCase capitalises each word, turning "ward
                            ' nurse" into "Ward Nurse". Encoding is applied after the case change,
                            ' so the name is escaped as it will be displayed.
                            sb.AppendLine(" For " & HttpUtility.HtmlEncode(StrConv(Doctor_Name, vbProperCase)))
                            sb.AppendLine(" <br />")
                        End If
                        If (Username <> "") Then
                            sb.AppendLine(" Entered by :" & HttpUtility.HtmlEncode(StrConv(Username, vbProperCase)))
                        End If
                        If (Doctor_Name <> "") Or (Username <> "") Then
                            sb.AppendLine("</div>")
                        End If
                    End If
                    sb.AppendLine("</div>")
                    ' The row builder is local to this call, so clearing it only affects this
                    ' invocation.
                    sbTreatmentBoardDetails.Clear()
                End If
            End If
            Return sb.ToString
        Catch ex As Exception
            Dim Gen As New GenFunction
            ' The log entry holds the method name taken through reflection, the exception message
            ' and the raw request URL. The caller then receives "", so a failure looks to the
            ' client like an empty section.
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the past medical history panel for type 3 rows. Arguments are parsed the same way as
    ''' in PhysicalExam. This method adds no user footer and writes the optional period after each
    ''' description.
    ''' </summary>
    <WebMethod>
    Public Shared Function PastMedicalHistory(paramData As Dictionary(Of String, String)) As String
        Try
            Dim objBll As EMRItemBLL = New EMRItemBLL()
            Dim ds As DataSet = New DataSet()
            Dim dtData As DataTable = New DataTable
            Dim sb As New System.Text.StringBuilder
            Dim GenFun As New GenFunction
            Dim strDoctorCode As String = ""

            Dim PtNo As String = paramData("PtNo")
            Dim VisitNo As String = paramData("VisitNo")
            Dim DoCode As String = paramData("DoCode")
            Dim MultiVitals As String = paramData("MultiVitals")
            Dim Mydata As String = paramData("Mydata")
            Dim ExpandMode As String = paramData("ExpandMode")
            Dim RowCount As Integer = 0
            Dim IpNo As String = ""
            ' A missing dictionary key or a non-numeric RowCount throws here and ends in the
            ' logged, empty result.
            Dim introwcount As Integer = CInt(paramData("RowCount"))
            Dim blnFirstRow As Boolean = False
            Dim strRow As String = "",
                Username As String = "",
                Doctor_Name As String = ""
            If Mydata = "Y" Then strDoctorCode = DoCode

            Dim _HospitalSettings = New HospitalSettingsDto()
            Dim objSettingsBLL As SettingsBLL = New SettingsBLL
            Dim objOpConsultBLL As OpConsultBLL = New OpConsultBLL

            Dim dt As DataTable = New DataTable
            Dim dt1 As DataTable = New DataTable
            Dim sbTreatmentBoardDetails As New System.Text.StringBuilder


            Dim Dateread As String = ""
            Dim prevOpnKey As Double
            'Past Medical History
            dt = objBll.LoadCompExam(0, CStr(3), PtNo, "", "", "Y", introwcount)
            If dt.Rows.Count > 0 Then
                ' Both the query argument and the filter use type 3. The filter and copy sit
                ' inside one check because CopyToDataTable cannot take an empty result.
                If dt.Select("COMPEXAMTYPE = 3").Length > 0 Then
                    dt1 = dt.Select("COMPEXAMTYPE = 3").CopyToDataTable()
                    If dt1.Rows.Count > 0 Then
                        For Each dr As DataRow In dt1.Rows
                            Dateread = ""
                            ' Dates are grouped by Opn_key exactly as in PhysicalExam. A row gets
                            ' a date only when its key differs from the row before it.
                            If Not prevOpnKey = Val(dr("Opn_key")) Then
                                Dateread = GenFun.GetDateString(CDate(dr("VSD_DATE")), "dd/MM/yyyy")
                            End If

                            sbTreatmentBoardDetails.AppendLine("<tr>")
                            If Not Dateread = "" Then
                                sbTreatmentBoardDetails.AppendLine("<td  style='width:15%;font-weight:bold;'><b class='subColortd' style='padding: 8px; width: 100%; display: inline-block; box-sizing: border-box;'>" & Dateread & "</b></td>")
                            Else
                                sbTreatmentBoardDetails.AppendLine("<td  style='width:15%;font-weight:bold;'></td>")
                            End If
                            sbTreatmentBoardDetails.AppendLine("<td style='width:85%;'>")
                            ' The period text is shown only when Val(Period) is above zero. Period
                            ' "3" gives "(3 " followed by the text from GetPeriodType and ")",
                            ' while "0", empty or non-numeric text shows nothing. IIf evaluates
                            ' both of its branches, so the PERIODTYPE conversion and lookup run
                            ' for every row, even when the period is hidden.
                            sbTreatmentBoardDetails.AppendLine("<span class='SubTextSummary'>" & HttpUtility.HtmlEncode(dr("DESCRIPTION").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & " " & IIf(Val(dr("Period")) > 0, "(" & HttpUtility.HtmlEncode(dr("Period").ToString()) & " " & objOpConsultBLL.GetPeriodType(CType(dr("PERIODTYPE"), EMRItemDto.PeriodTypes)) & ")", "") & "</span>")
                            ' The remarks are encoded, but their newlines are left as raw
                            ' characters rather than <br /> tags.
                            sbTreatmentBoardDetails.AppendLine("<div class='divArticle'>" & HttpUtility.HtmlEncode(dr("REMARKS").ToString()) & "</div>")
                            sbTreatmentBoardDetails.AppendLine("</td></tr>")
                            prevOpnKey = Val(dr("Opn_key"))
                        Next
                    End If
                End If
                dt1.Clear()
                ' The outer panel is written only when the loop produced rows. With no type 3
                ' data, the method returns an empty string.
                If sbTreatmentBoardDetails.Length > 0 Then
                    sb.AppendLine("<div id='divPastMedical' class='TSDashBoard ThirtyPerW LGBorder '>")
                    sb.AppendLine("<h4>PAST MEDICAL HISTORY<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                    sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    sb.AppendLine("<table style='width:100%' cellpadding='0' cellspacing='0'>")
                    sb.AppendLine(sbTreatmentBoardDetails.ToString)
                    sb.AppendLine("</table>")
                    sb.AppendLine("</div>")
                    sb.AppendLine("</div>")
                    sbTreatmentBoardDetails.Clear()
                End If
            End If

            Return sb.ToString
        Catch ex As Exception
            Dim Gen As New GenFunction
            ' Failures are logged with the method name and request URL, then reported to the
            ' caller as an empty string.
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the social history panel for type 7 rows. Each item shows its description, a Yes/No
    ''' use flag, the optional period and the remarks, with line breaks converted in both
    ''' description and remarks.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SocialHistory(paramData As Dictionary(Of String, String)) As String
        Try

            Dim objBll As EMRItemBLL = New EMRItemBLL()
            Dim ds As DataSet = New DataSet()
            Dim dtData As DataTable = New DataTable
            Dim sb As New System.Text.StringBuilder
            Dim GenFun As New GenFunction
            Dim strDoctorCode As String = ""

            Dim PtNo As String = paramData("PtNo")
            Dim VisitNo As String = paramData("VisitNo")
            Dim DoCode As String = paramData("DoCode")
            Dim MultiVitals As String = paramData("MultiVitals")
            Dim Mydata As String = paramData("Mydata")
            Dim ExpandMode As String = paramData("ExpandMode")
            Dim RowCount As Integer = 0
            Dim IpNo As String = ""
            ' As in the other methods, a missing key or an unparsable RowCount makes the Catch
            ' return "".
            Dim introwcount As Integer = CInt(paramData("RowCount"))
            Dim blnFirstRow As Boolean = False
            Dim strRow As String = "",
                Username As String = "",
                Doctor_Name As String = ""
            If Mydata = "Y" Then strDoctorCode = DoCode

            Dim _HospitalSettings = New HospitalSettingsDto()
            Dim objSettingsBLL As SettingsBLL = New SettingsBLL
            Dim objOpConsultBLL As OpConsultBLL = New OpConsultBLL

            Dim dt As DataTable = New DataTable
            Dim dt1 As DataTable = New DataTable
            Dim sbTreatmentBoardDetails As New System.Text.StringBuilder


            Dim Dateread As String = ""
            Dim prevOpnKey As Double

            dt = objBll.LoadCompExam(0, CStr(7), PtNo, "", "", "Y", introwcount)
            If dt.Rows.Count > 0 Then
                If dt.Select("COMPEXAMTYPE = 7").Length > 0 Then
                    ' The filter uses the same type 7 passed to LoadCompExam. The Length check
                    ' prevents CopyToDataTable from running on an empty selection.
                    dt1 = dt.Select("COMPEXAMTYPE = 7").CopyToDataTable()
                    If dt1.Rows.Count > 0 Then

                        For Each dr As DataRow In dt1.Rows
                            Dateread = ""
                            ' A date is shown only when Opn_key changes from the previous row, the
                            ' same grouping as in PhysicalExam.
                            If Not prevOpnKey = Val(dr("Opn_key")) Then
                                Dateread = GenFun.GetDateString(CDate(dr("VSD_DATE")), "dd/MM/yyyy")
                            End If

                            sbTreatmentBoardDetails.AppendLine("<tr>")
                            If Not Dateread = "" Then
                                sbTreatmentBoardDetails.AppendLine("<td  style='width:15%;font-weight:bold;'><b class='subColortd' style='padding: 8px; width: 100%; display: inline-block; box-sizing: border-box;'>" & Dateread & "</b></td>")
                            Else
                                sbTreatmentBoardDetails.AppendLine("<td  style='width:15%;font-weight:bold;'></td>")
                            End If
                            sbTreatmentBoardDetails.AppendLine("<td style='width:85%;'>")
                            ' "Yes" appears only when USEYES equals "1", and any other value shows
                            ' "No". The period follows the rule in PastMedicalHistory: it appears
                            ' only when Val(Period) > 0. Because IIf evaluates both branches,
                            ' PERIODTYPE is converted for every row.
                            sbTreatmentBoardDetails.AppendLine("<span class='SubTextSummary'>" & HttpUtility.HtmlEncode(dr("DESCRIPTION").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & " : " & IIf(dr("USEYES") = "1", "Yes", "No") & " " & IIf(Val(dr("Period")) > 0, "(" & HttpUtility.HtmlEncode(dr("Period").ToString()) & " " & objOpConsultBLL.GetPeriodType(CType(dr("PERIODTYPE"), EMRItemDto.PeriodTypes)) & ")", "") & "</span>")
                            ' Unlike in PastMedicalHistory, the remarks here have their line
                            ' breaks turned into <br /> tags after encoding, with CRLF replaced
                            ' first so each pair yields one break.
                            sbTreatmentBoardDetails.AppendLine("<div class='divArticle'>" & HttpUtility.HtmlEncode(dr("REMARKS").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & "</div>")
                            sbTreatmentBoardDetails.AppendLine("</td></tr>")
                            prevOpnKey = Val(dr("Opn_key"))
                        Next

                    End If
                End If


                dt1.Clear()
                ' The panel is emitted only when at least one social history row was rendered. An
                ' empty builder leaves the result as "".
                If sbTreatmentBoardDetails.Length > 0 Then
                    sb.AppendLine("<div id='divSocialHist' class='TSDashBoard ThirtyPerW LGBorder '>")
                    sb.AppendLine("<h4>SOCIAL HISTORY<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")
                    sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    sb.AppendLine("<table style='width:100%' cellpadding='0' cellspacing='0'>")
                    sb.AppendLine(sbTreatmentBoardDetails.ToString)
                    sb.AppendLine("</table>")
                    sb.AppendLine("</div>")

                    sb.AppendLine("</div>")
                    sbTreatmentBoardDetails.Clear()
                End If
                If dt1.Rows.Count > 0 Then
                    sb.AppendLine("</div>")
                    sb.AppendLine("</div>")

                End If
                dt1.Clear()

            End If
            Return sb.ToString
        Catch ex As Exception
            Dim Gen As New GenFunction
            ' The exception is logged with the method name and raw URL, and the client receives an
            ' empty string.
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the past surgical history panel for type 4 rows. Its row layout matches
    ''' PastMedicalHistory, but the remarks have their line breaks converted to &lt;br /&gt; tags as
    ''' in SocialHistory.
    ''' </summary>
    <WebMethod()>
    Public Shared Function PasSurgicalHistory(paramData As Dictionary(Of String, String)) As String
        Try

            Dim objBll As EMRItemBLL = New EMRItemBLL()
            Dim ds As DataSet = New DataSet()
            Dim dtData As DataTable = New DataTable
            Dim sb As New System.Text.StringBuilder
            Dim GenFun As New GenFunction
            Dim strDoctorCode As String = ""

            Dim PtNo As String = paramData("PtNo")
            Dim VisitNo As String = paramData("VisitNo")
            Dim DoCode As String = paramData("DoCode")
            Dim MultiVitals As String = paramData("MultiVitals")
            Dim Mydata As String = paramData("Mydata")
            Dim ExpandMode As String = paramData("ExpandMode")
            Dim RowCount As Integer = 0
            Dim IpNo As String = ""
            ' A missing key or non-numeric RowCount throws, is logged, and the method returns "".
            Dim introwcount As Integer = CInt(paramData("RowCount"))
            Dim blnFirstRow As Boolean = False
            Dim strRow As String = "",
                Username As String = "",
                Doctor_Name As String = ""
            If Mydata = "Y" Then strDoctorCode = DoCode

            Dim _HospitalSettings = New HospitalSettingsDto()
            Dim objSettingsBLL As SettingsBLL = New SettingsBLL
            Dim objOpConsultBLL As OpConsultBLL = New OpConsultBLL

            Dim dt As DataTable = New DataTable
            Dim dt1 As DataTable = New DataTable
            Dim sbTreatmentBoardDetails As New System.Text.StringBuilder


            Dim Dateread As String = ""
            Dim prevOpnKey As Double

            dt = objBll.LoadCompExam(0, CStr(4), PtNo, "", "", "Y", introwcount)

            If dt.Rows.Count > 0 Then
                If dt.Select("COMPEXAMTYPE = 4").Length > 0 Then
                    ' The selection for type 4 is checked for matches before CopyToDataTable,
                    ' which cannot copy an empty selection.
                    dt1 = dt.Select("COMPEXAMTYPE = 4").CopyToDataTable()

                    If dt1.Rows.Count > 0 Then

                        For Each dr As DataRow In dt1.Rows
                            Dateread = ""
                            ' Rows that share an Opn_key with the previous row get a blank date
                            ' cell, so each entry's items sit under a single date.
                            If Not prevOpnKey = Val(dr("Opn_key")) Then
                                Dateread = GenFun.GetDateString(CDate(dr("VSD_DATE")), "dd/MM/yyyy")
                            End If

                            sbTreatmentBoardDetails.AppendLine("<tr>")
                            If Not Dateread = "" Then
                                sbTreatmentBoardDetails.AppendLine("<td  style='width:15%;font-weight:bold;'><b class='subColortd' style='padding: 8px; width: 100%; display: inline-block; box-sizing: border-box;'>" & Dateread & "</b></td>")
                            Else
                                sbTreatmentBoardDetails.AppendLine("<td  style='width:15%;font-weight:bold;'></td>")
                            End If
                            sbTreatmentBoardDetails.AppendLine("<td style='width:85%;'>")
                            ' The period appears in parentheses only for a positive Val(Period).
                            ' The PERIODTYPE conversion and GetPeriodType call are evaluated for
                            ' every row because IIf evaluates both arguments.
                            sbTreatmentBoardDetails.AppendLine("<span class='SubTextSummary'>" & HttpUtility.HtmlEncode(dr("DESCRIPTION").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & " " & IIf(Val(dr("Period")) > 0, "(" & HttpUtility.HtmlEncode(dr("Period").ToString()) & " " & objOpConsultBLL.GetPeriodType(CType(dr("PERIODTYPE"), EMRItemDto.PeriodTypes)) & ")", "") & "</span>")
                            ' The remarks are encoded before newline conversion, so the inserted
                            ' <br /> tags survive while any markup in the data is escaped.
                            sbTreatmentBoardDetails.AppendLine("<div class='divArticle'>" & HttpUtility.HtmlEncode(dr("REMARKS").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & "</div>")
                            sbTreatmentBoardDetails.AppendLine("</td></tr>")
                            prevOpnKey = Val(dr("Opn_key"))
                        Next

                    End If
                End If
                dt1.Clear()
                ' The wrapper with id divSurgicalHist is written only when rows exist. Otherwise
                ' the method returns an empty string.
                If sbTreatmentBoardDetails.Length > 0 Then
                    sb.AppendLine("<div id='divSurgicalHist' class='TSDashBoard ThirtyPerW LGBorder '>")
                    sb.AppendLine("<h4>PAST SURGICAL HISTORY<img src='../img/maximize16.png' class='DocMaximize FLR' data-value=""0""  title='Maximize View' /></h4>")

                    sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    sb.AppendLine("<table style='width:100%' cellpadding='0' cellspacing='0'>")
                    sb.AppendLine(sbTreatmentBoardDetails.ToString)
                    sb.AppendLine("</table>")
                    sb.AppendLine("</div>")
                    sb.AppendLine("</div>")
                    sbTreatmentBoardDetails.Clear()
                End If
                dt1.Clear()
            End If
            Return sb.ToString
        Catch ex As Exception
            Dim Gen As New GenFunction
            ' The error is logged with the method name and request URL, and "" is returned, so the
            ' caller cannot tell a failure from an empty history.
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

End Class
