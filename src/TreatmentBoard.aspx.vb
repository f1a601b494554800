Imports System.Web.Services
Imports System
Imports System.Linq
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class EMR_TreatmentBoard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Controls declared WithEvents on the page instance; the two Shared web methods below cannot
    ''' reach instance fields and build their HTML without them.
    ''' </summary>
    Protected WithEvents Head1 As HtmlHead
    Protected WithEvents hdnMoreDetails As HtmlInputHidden
    Protected WithEvents rptDrugAllergyHistory As Repeater
    Protected WithEvents rptOtherAllergyHistory As Repeater
    Protected WithEvents divViewVisitDatesHistory As HtmlGenericControl

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Page method called from client script; returns the Visit/Admission panel as an HTML string.
    ''' It always reads the keys PtNo, VisitNo, DoCode, MultiVitals, Mydata, ExpandMode, RowCount
    ''' and DistinctData, and Dictionary indexing throws on a missing key, so the client must send
    ''' each one. That exception and any other go to the Catch, which logs and returns an empty
    ''' string, the same result as a patient with no visits.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadVisit(ByVal paramData As Dictionary(Of String, String)) As String

        Try

            Dim treatmentsBLL As New Cylaza.Mediware.CAS.Domain.TreatmentBoardBLL
            Dim dsVisits As New DataSet
            Dim dtVisits As New DataTable
            Dim sbVisit As New System.Text.StringBuilder
            Dim genFun As New GenFunction
            Dim strDoctorCode As String = ""          '/Chks current login doctor filter
            Dim strPtNo As String = paramData("PtNo")
            Dim strVIsitNo As String = paramData("VisitNo")
            Dim strDocode As String = paramData("DoCode")
            Dim strMultiVitals As String = paramData("MultiVitals")
            Dim strMydata As String = paramData("Mydata")
            Dim strExpandMode As String = paramData("ExpandMode")
            Dim Rowcount As Integer = 0
            Dim OPIP As String = ""
            ' Assigning the string straight to Integer relies on implicit conversion, so a
            ' non-numeric RowCount throws and the method returns an empty string.
            Dim intRowCount As Integer = paramData("RowCount")
            Dim strvisithistory As Boolean = False
            If strMydata = "Y" Then  '/Chks current login doctor filter
                strDoctorCode = strDocode
            End If
            Dim opHistoryDis As String = ""
            Dim settingsBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
            Dim doSettings As New Cylaza.Mediware.CAS.Core.DoctorSettingsDto

            Dim strDepartCode As String = ""
            ' Settings come from the session's DoCode, not the DoCode in paramData, so the
            ' department filter follows the signed-in doctor.
            doSettings = settingsBLL.GetDoctorSettings(HttpContext.Current.Session("DoCode"))

            ' Only Mydata = Y narrows the visit list to that doctor's department; otherwise
            ' strDepartCode is still an empty string when passed to GetVisits.
            If strMydata = "Y" Then  '/Chks current login doctor filter

                strDepartCode = doSettings.DepartmentCode
            End If
            ' The History toggle applies only when Mydata is exactly N. DistinctData F passes
            ' history False and draws the button active, while Y or T pass history True with a
            ' plain button. Any other combination keeps history False and shows no button. Or does
            ' not short-circuit, so all three comparisons always run.
            If (paramData("DistinctData") = "Y" Or paramData("DistinctData") = "T" Or paramData("DistinctData") = "F") And strMydata = "N" Then
                If paramData("DistinctData") = "F" Then
                    strvisithistory = False
                    opHistoryDis = "<button type='button' class='OptAllButton ActiveButton'> History</button>"
                Else
                    strvisithistory = True
                    opHistoryDis = "<button type='button' class='OptAllButton'> History</button>"
                End If

            End If

            ' The client's RowCount goes through as the limit. An empty table skips all markup, so
            ' the method returns an empty string rather than an empty panel.
            dtVisits = treatmentsBLL.GetVisits(strPtNo, strDepartCode, strvisithistory, intRowCount)
            If dtVisits.Rows.Count > 0 Then

                ' ExpandMode Y draws the maximized layout, with the W98 class, a minimize icon, a
                ' left-aligned table and the History button. Any other value draws the compact
                ' layout with a maximize icon, so opHistoryDis appears only when expanded.
                If strExpandMode = "Y" Then
                    sbVisit.AppendLine("<div id='divVisits' class='TSDashBoard ThirtyPerW LGBorder  draggable W98'>")
                    sbVisit.AppendLine("<h4 class='clsDragico'>Visit/Admission <img src='../img/minimize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Minimize View' />")
                    sbVisit.AppendLine("" + opHistoryDis + "</h4>")
                    sbVisit.AppendLine("<table id='tblvisits' style='width:100%;text-align: left; margin-top: -1%;' >")
                Else
                    sbVisit.AppendLine("<div id='divVisits' class='TSDashBoard ThirtyPerW LGBorder  draggable'>")
                    sbVisit.AppendLine("<h4 class='clsDragico'>Visit/Admission  <img src='../img/maximize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Maximize View'/></h4>")
                    sbVisit.AppendLine("<table id='tblvisits' style='width:100%;text-align: center; margin-top: -4%;height:85%;' >")
                End If
                For Each visitdr As DataRow In dtVisits.Rows
                    ' Each row carries OPIP, doctor code, visit number, opnkey and visit date as
                    ' data- attributes for client script to read. Database text is HTML-encoded,
                    ' while GetDateString formats the date as dd/MM/yyyy.
                    sbVisit.AppendLine("<tr style='height:25px;cursor:pointer;' data-opip='" + HttpUtility.HtmlEncode(visitdr("OPIP").ToString()) + "'  data-docode='" & HttpUtility.HtmlEncode(visitdr("do_code").ToString()) & "' data-visitno='" & HttpUtility.HtmlEncode(visitdr("visitno").ToString()) & "' data-opnkey='" & HttpUtility.HtmlEncode(visitdr("opnkey").ToString()) & "' data-visitdate='" & genFun.GetDateString(visitdr("Visitdate"), "dd/MM/yyyy") & "'><td class='subColortd' style='text-align: center; width:30%;'><div >")
                    ' Any OPIP other than exactly OP, including an empty value, gets the IP badge
                    ' titled Admission.
                    If visitdr("OPIP").ToString() = "OP" Then
                        sbVisit.AppendLine("<span style='display: inline-block; background-color: #2196F3; padding: 3px; font-weight: bold;color: white; border-radius: 5px;font-size: 11px;' title='Visit' >OP</span> ")
                    Else
                        sbVisit.AppendLine("<span style='display: inline-block; background-color: #795548; padding: 3px; font-weight: bold;color: white; border-radius: 5px;font-size: 11px;' title='Admission'>IP</span> ")
                    End If
                    ' The time pattern embeds a line break and a day-name pattern. The whole
                    ' formatted string is upper-cased, so the AM/PM designator and day name appear
                    ' in capitals under the date.
                    sbVisit.AppendLine("<b>" + genFun.GetDateString(visitdr("VISITDATE"), "dd/MM/yyyy") + "</b></br><span style='display: inline-block; margin-left: 20px;'>" + genFun.GetDateString(visitdr("VISITTIME"), "hh:mm:ss tt  <br/> ddd").ToUpper() + "</span>")
                    sbVisit.AppendLine(" </div></td><td style='width:70%;'><div><b>Dr." & HttpUtility.HtmlEncode(visitdr("DOCNAME").ToString()) & "</b>")
                    sbVisit.AppendLine(" <br/>" & HttpUtility.HtmlEncode(visitdr("SPECIALITY").ToString()) & "</div>")
                    sbVisit.AppendLine("</td></tr>")

                Next
                ' Closed only inside the non-empty branch, matching the opening div and table
                ' written above.
                sbVisit.AppendLine("</table></div>")
            End If


            Return sbVisit.ToString

        Catch ex As Exception
            ' A fresh GenFunction is needed because variables declared in the Try block are out of
            ' scope here; the log gets the method name, message and request URL.
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Builds the Diagnosis panel with the same paramData keys and log-and-empty-string error
    ''' handling as LoadVisit. RowCount is still read and converted, so a non-numeric value still
    ''' fails, but the fetch always asks for 100.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadDiagnosis(ByVal paramData As Dictionary(Of String, String)) As String


        Try
            Dim treatmentsBLL As New Cylaza.Mediware.CAS.Domain.TreatmentBoardBLL
            Dim dsDiag As New DataSet
            Dim dtDiag As New DataTable
            Dim sbDiag As New System.Text.StringBuilder
            Dim genFun As New GenFunction
            Dim strDoctorCode As String = ""
            Dim strPtNo As String = paramData("PtNo")
            Dim strVIsitNo As String = paramData("VisitNo")
            Dim strDocode As String = paramData("DoCode")
            Dim strMultiVitals As String = paramData("MultiVitals")
            Dim strMydata As String = paramData("Mydata")
            Dim strExpandMode As String = paramData("ExpandMode")
            Dim Rowcount As Integer = 0
            Dim OPIP As String = ""
            Dim intRowCount As Integer = paramData("RowCount")
            Dim strvisithistory As Boolean = False
            Dim opHistoryDis As String = ""
            Dim strDepartCode As String = ""
            Dim hosSettingsDTO As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
            Dim settingsBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
            Dim ChkOPIP As Boolean = False
            Dim strHistoryText As String = ""
            Dim primarydiag As Boolean = False
            Dim secondarydiag As Boolean = False


            ' The same DistinctData and Mydata rule as LoadVisit decides the history flag passed
            ' to GetOpDiagnosis.
            If (paramData("DistinctData") = "Y" Or paramData("DistinctData") = "T" Or paramData("DistinctData") = "F") And strMydata = "N" Then
                If paramData("DistinctData") = "F" Then
                    strvisithistory = False
                    opHistoryDis = "<button type='button' class='OptAllButton ActiveButton'> History</button>"
                Else
                    strvisithistory = True
                    opHistoryDis = "<button type='button' class='OptAllButton'> History</button>"
                End If
            End If
            Dim doSettings As New Cylaza.Mediware.CAS.Core.DoctorSettingsDto

            hosSettingsDTO = settingsBLL.GetHospitalSettings()
            ' As in LoadVisit, the department comes from the session doctor's settings and is used
            ' only when Mydata is Y.
            doSettings = settingsBLL.GetDoctorSettings(HttpContext.Current.Session("DoCode"))
            If strMydata = "Y" Then  '/Chks current login doctor filter
                strDepartCode = doSettings.DepartmentCode
            End If
            ' Only the first table of the returned DataSet is read. Rows must arrive grouped by
            ' OPN_KEY, because the loop starts a new table row whenever the key differs from the
            ' previous row's; the same key split by another key would appear twice.
            dsDiag = treatmentsBLL.GetOpDiagnosis(strPtNo, strDepartCode, strvisithistory, 100)
            dtDiag = dsDiag.Tables(0)


            If dtDiag.Rows.Count > 0 Then
                ' Holds the previous row's OPN_KEY; 0 marks that no table row is open yet, so the
                ' closing tags are skipped for the first group.
                Dim opnkey As Double = 0
                If strExpandMode = "Y" Then
                    sbDiag.AppendLine("<div id='divDiag' class='TSDashBoard ThirtyPerW LGBorder  draggable HAW98'>")
                    sbDiag.AppendLine("<h4 class='clsDragico'>Diagnosis <img src='../img/minimize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Minimize View'/></h4>")
                    sbDiag.AppendLine("<table id='tbldiag' style='width:100%;text-align: left;margin-top: -1%;' class=''>")
                Else
                    sbDiag.AppendLine("<div id='divDiag' class='TSDashBoard ThirtyPerW LGBorder  draggable'>")
                    sbDiag.AppendLine("<h4 class='clsDragico'>Diagnosis <img src='../img/maximize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Maximize View'/></h4>")
                    sbDiag.AppendLine("<table id='tbldiag' style='width:100%;text-align: left;margin-top: -4%;height:85%;' class=''>")
                End If

                For Each visitdr As DataRow In dtDiag.Rows
                    ' On a new OPN_KEY: close the previous group's cell and row, write the
                    ' VSD_DATE cell, open the entries cell and reset both badge flags, so each
                    ' group shows PD and SD at most once. Keys 5, 5, 7 give two rows, and the
                    ' second 5 appends to the first row's cell.
                    If opnkey <> visitdr("OPN_KEY") Then
                        If opnkey <> 0 Then
                            sbDiag.AppendLine("</td></tr>")
                        End If

                        sbDiag.AppendLine("<tr style=''><td class='subColortd' style='text-align: center; width:30%;vertical-align:top;'><div ><b>" + genFun.GetDateString(visitdr("VSD_DATE"), "dd/MM/yyyy <br/> hh:mm:ss tt ") + "</b></div></td>")

                        sbDiag.AppendLine("<td>")
                        primarydiag = False
                        secondarydiag = False
                    End If

                    ' A row without ICD_CODE adds no coded entry but can still supply the group's
                    ' free-text OD line below.
                    If Not IsDBNull(visitdr("ICD_CODE")) Then
                        sbDiag.AppendLine("<article> ")

                        ' Type 1 and other types get the same badge logic and differ only in the
                        ' text written before the code in the last cell.
                        If Not IsDBNull(visitdr("ICD_TYPE")) AndAlso visitdr("ICD_TYPE") = 1 Then
                            sbDiag.AppendLine("<table><tr><td>")
                            ' ICD_LEVEL 2 is secondary and any other level is primary. Only the
                            ' first of each kind in a group gets the badge; later ones get a 30px
                            ' spacer so the codes line up. Levels 1, 2, 2 render PD, SD, spacer.
                            If visitdr("ICD_LEVEL") = 2 Then
                                If secondarydiag = False Then

                                    sbDiag.AppendLine("<div title='Secondary Diagnosis' class='diag'> SD </div>")
                                    secondarydiag = True
                                Else
                                    sbDiag.AppendLine("<div style='width:30px;' ></div>")
                                End If
                            Else
                                If primarydiag = False Then
                                    sbDiag.AppendLine("<div title='Primary Diagnosis'  class=' diag'>PD</div>")
                                    primarydiag = True
                                Else
                                    sbDiag.AppendLine("<div style='width:30px;' ></div>")
                                End If
                            End If

                            sbDiag.AppendLine("</td><td><b>? " & HttpUtility.HtmlEncode(visitdr("ICD_CODE").ToString()) & "</b> - " & HttpUtility.HtmlEncode(visitdr("ICC_DESC").ToString()) & "</td></tr></table></article>")
                        Else
                            sbDiag.AppendLine("<table><tr><td>")
                            If visitdr("ICD_LEVEL") = 2 Then
                                If secondarydiag = False Then
                                    sbDiag.AppendLine("<div title='Secondary Diagnosis' class='diag'> SD </div>")
                                    secondarydiag = True
                                Else
                                    sbDiag.AppendLine("<div style='width:30px;' ></div>")
                                End If
                            Else
                                If primarydiag = False Then
                                    sbDiag.AppendLine("<div title='Primary Diagnosis'  class=' diag'>PD</div>")
                                    primarydiag = True
                                Else
                                    sbDiag.AppendLine("<div style='width:30px;' ></div>")
                                End If
                            End If

                            sbDiag.AppendLine("</td><td><b>" & HttpUtility.HtmlEncode(visitdr("ICD_CODE").ToString()) & "</b> - " & HttpUtility.HtmlEncode(visitdr("ICC_DESC").ToString()) & "</td></tr></table></article>")
                        End If

                    End If


                    ' Checked before opnkey is updated, so OPC_DIAGN is taken only from a group's
                    ' first row. The text is encoded first, then CRLF is replaced before lone CR
                    ' and LF, so a Windows line ending becomes one <br /> rather than two.
                    If opnkey <> visitdr("OPN_KEY") Then
                        If Not IsDBNull(visitdr("OPC_DIAGN")) Then
                            sbDiag.AppendLine("<article><table><tr><td><div title='Other Diagnosis'  class='diag'> OD </div></td><td>" + HttpUtility.HtmlEncode(visitdr("OPC_DIAGN").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") + "</td></tr></table></article>")
                        End If
                    End If
                    ' Updating the key last is what lets both key checks above compare against the
                    ' previous row.
                    opnkey = visitdr("OPN_KEY")

                Next
                ' Closes the last group's cell and row; the in-loop close does this only when a
                ' following key appears.
                sbDiag.AppendLine("</td></tr>")
                sbDiag.AppendLine("</table></div>")
            End If



            Return sbDiag.ToString

        Catch ex As Exception
            ' Same fallback as LoadVisit: the failure is logged and the client receives an empty
            ' string.
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try

    End Function

End Class
