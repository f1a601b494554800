Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Net
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Text
Imports System.Data
Imports System.Security.Principal
Imports System.Web
Partial Class EMR_TreatmentBoard
    Inherits System.Web.UI.Page
#Region "WebServices"
    ''' <summary>
    ''' Renders the physiotherapy-notes card for paramData("PtNo") from PhysiotherapyBLL results.
    ''' Rows are grouped by result date: each change of the formatted date writes a shaded row with
    ''' a running session number and the date. A detail row follows only when the procedure, note or
    ''' advice has any text. It returns "" when there are no results or on any exception.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadPhysiotherapyNotes(ByVal paramData As Dictionary(Of String, String)) As String
        Try
            Dim objTreatmentBoardBLL As New TreatmentBoardBLL()
            Dim dsPhysioNotes As New DataSet()
            Dim dtPhysioNotes As New DataTable
            Dim sbPhysioNotes As New Text.StringBuilder
            Dim objGenFun As New GenFunction()
            Dim strDoctorCode As String = ""
            Dim PtNo As String = paramData("PtNo")
            Dim VisitNo As String = paramData("VisitNo")
            Dim DocCode As String = paramData("DoCode")
            Dim MultiVitals As String = paramData("MultiVitals")
            Dim mydata As String = paramData("Mydata")
            Dim ExpandMode = paramData("ExpandMode")
            Dim PhysioNotesCount As Integer = 0
            Dim routine As String = ""
            ' RowCount is converted implicitly to Integer, so a non-numeric value throws and the
            ' catch returns "".
            Dim Rowcount As Integer = paramData("RowCount")
            Dim edit As Boolean = False
            Dim groupName As String = ""
            If mydata = "Y" Then
                strDoctorCode = DocCode
            End If
            Dim sbPhysioNotesList As New System.Text.StringBuilder
            Dim objPhysiotherapyBLL As New Cylaza.Mediware.CAS.Domain.PhysiotherapyBLL
            dtPhysioNotes.Clear()
            dtPhysioNotes.Reset()
            ' This replaces the table cleared and reset above. The result may be Nothing, which
            ' the next test allows for.
            dtPhysioNotes = objPhysiotherapyBLL.PhysiotherapyResultView(PtNo, "", "", "", "Y")
            If Not dtPhysioNotes Is Nothing AndAlso dtPhysioNotes.Rows.Count > 0 Then
                PhysioNotesCount = 0
                sbPhysioNotes.AppendLine("<div id='divPhysioNotesData'><div id='divPhysioNotes' class='TSDashBoard SixtyPerW LGBorder W98' >")
                sbPhysioNotes.AppendLine("<h4> PHYSIOTHERAPY NOTE <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' data-value=""0"" title='Minimize View' /></h4>")
                sbPhysioNotes.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                sbPhysioNotes.AppendLine("<table class='TableData FS12 TableDataHover' style='width:100%;' cellspacing='0' cellpadding='5'>")
                sbPhysioNotes.AppendLine("<tr>")
                sbPhysioNotes.AppendLine("<td class='TableHead' style='width:5%;text-align:left;'>Sl#</td>")
                sbPhysioNotes.AppendLine("<td class='TableHead' style='width:12%;text-align:left;'>Date</td>")
                sbPhysioNotes.AppendLine("<td class='TableHead' style='width:30%;text-align:left;'>Procedure</td>")
                sbPhysioNotes.AppendLine("<td class='TableHead' style='width:33%;text-align:left;'>Note</td>")
                sbPhysioNotes.AppendLine("<td class='TableHead' style='width:20%;text-align:left;'>Advice</td>")
                sbPhysioNotes.AppendLine("</tr>")
                Dim PhysioNotesDate As String = ""
                Dim PhysioNoteRowDate As String = ""
                Dim SessionCode As Integer = 0
                Dim SessionCount As Integer = 0
                ' Grouping depends on the order of the returned rows, since each row is compared
                ' only with the previous one. Example: dates A, A, B, A produce session headers 1
                ' (A), 2 (B) and 3 (A).
                For j As Integer = 0 To dtPhysioNotes.Rows.Count - 1
                    PhysioNoteRowDate = objGenFun.GetDateString(dtPhysioNotes.Rows(j)("PHY_RESULTDATE"), "dd/MM/yyyy")
                    ' The comparison uses the formatted day string, so results with different
                    ' times on the same day fall under one header.
                    If PhysioNotesDate <> PhysioNoteRowDate Then
                        sbPhysioNotes.AppendLine("<tr class='clsPhysioNoteRow' style='background-color:#efe8e8;'>")
                        SessionCount += 1
                        PhysioNotesCount = PhysioNotesCount + 1
                        sbPhysioNotes.AppendLine("<td>" & SessionCount & "</td>")
                        sbPhysioNotes.AppendLine("<td colspan='4'> " & PhysioNoteRowDate & "</td>")
                        sbPhysioNotes.AppendLine("</tr>")
                    End If
                    ' A detail row is written only when at least one of the three text columns is
                    ' non-empty. A DBNull value converts to "" and counts as empty.
                    If dtPhysioNotes(j)("PDC_DESC").ToString <> "" Or dtPhysioNotes(j)("SRESULT").ToString <> "" Or dtPhysioNotes(j)("ADVICE").ToString <> "" Then
                        sbPhysioNotes.AppendLine("<tr>")
                        sbPhysioNotes.AppendLine("<td></td>")
                        sbPhysioNotes.AppendLine("<td></td>")
                        sbPhysioNotes.AppendLine("<td>" & HttpUtility.HtmlEncode(dtPhysioNotes(j)("PDC_DESC").ToString) & "</td>")
                        ' pre-wrap makes line breaks in the encoded note and advice text show in
                        ' the browser.
                        sbPhysioNotes.AppendLine("<td style='white-space:pre-wrap;'>" & HttpUtility.HtmlEncode(dtPhysioNotes(j)("SRESULT").ToString) & "</td>")
                        sbPhysioNotes.AppendLine("<td style='white-space:pre-wrap;'>" & HttpUtility.HtmlEncode(dtPhysioNotes(j)("ADVICE").ToString) & "</td>")
                        sbPhysioNotes.AppendLine("</tr>")
                    End If
                    PhysioNotesDate = PhysioNoteRowDate
                    ' sessioncode is converted directly to Integer. A DBNull or non-numeric value
                    ' throws, which sends the whole card to the catch and returns "".
                    SessionCode = dtPhysioNotes.Rows(j)("sessioncode")
                Next
                ' This closes, in order, the table, DashContent, divPhysioNotes and the outer
                ' divPhysioNotesData.
                sbPhysioNotes.AppendLine("</table></div></div></div>")
            End If
            Return sbPhysioNotes.ToString()
        Catch ex As Exception
            Dim objGenFun As New GenFunction()
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                                   " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Downloads the bytes at sFile through GetImageFromUrl and returns them as a data URI labelled
    ''' image/png, whatever the actual content is. Any download or encoding failure is logged and
    ''' turned into "".
    ''' </summary>
    Public Shared Function GetImageDataAsBase64(ByVal sFile As String) As String
        Try
            Return "data:image/png;base64, " + Convert.ToBase64String(GetImageFromUrl(sFile))
        Catch ex As Exception
            Dim objGenFun As New GenFunction()
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                                   " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Fetches the URL synchronously with WebClient.DownloadData and returns the raw bytes. Errors
    ''' are not caught here and reach the caller; the Using block disposes the client either way.
    ''' </summary>
    Public Shared Function GetImageFromUrl(ByVal Url As String) As Byte()
        Using client As New WebClient
            Return client.DownloadData(Url)
        End Using
    End Function
#End Region
#Region "For LoadOrdersStatus"
    ''' <summary>
    ''' Renders the investigation-order-status card. It loads the doctor's settings using
    ''' paramData("DoCode"), and the order history using the patient and strDoctorCode, which stays
    ''' "" unless Mydata is "Y". Orders are grouped under a heading per visit (VSC_SLNO), with a
    ''' serial number that restarts for each visit and a Completed/Billed/Pending status. It returns
    ''' "" when there is no history or on any exception.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadOrdersStatus(ByVal paramData As Dictionary(Of String, String)) As String
        Try
            Dim objTreatmentBoardBLL As New TreatmentBoardBLL()
            Dim dsOrderStatus As New DataSet()
            Dim dtOrderStatus As New DataTable
            Dim sbOrderStatusHistory As New Text.StringBuilder
            Dim objGenFun As New GenFunction()
            Dim strDoctorCode As String = ""
            Dim PtNo As String = paramData("PtNo")
            Dim VisitNo As String = paramData("VisitNo")
            Dim DocCode As String = paramData("DoCode")
            Dim MultiVitals As String = paramData("MultiVitals")
            Dim mydata As String = paramData("Mydata")
            Dim ExpandMode = paramData("ExpandMode")
            ' The implicit conversion of RowCount to Integer throws for non-numeric text, ending
            ' in the catch.
            Dim countOrderStatus As Integer = paramData("RowCount")
            Dim OrderStatusCount As Integer = 0
            Dim routine As String = ""
            Dim edit As Boolean = False
            If mydata = "Y" Then
                strDoctorCode = DocCode
            End If
            Dim dtOrderHistory As New DataTable
            OrderStatusCount = 0
            Dim objSettingDto As New DoctorSettingsDto
            Dim objSetting As New SettingsBLL
            ' ToothNoInvgst from these settings controls the Tooth column. It is tested in both
            ' the header and each data row, so the header and rows always have the same number of
            ' columns.
            objSettingDto = objSetting.GetDoctorSettings(DocCode)
            dtOrderHistory = objTreatmentBoardBLL.GetInvestigationRequestsHistory(strDoctorCode, PtNo, "", "")
            If dtOrderHistory.Rows.Count > 0 Then
                sbOrderStatusHistory.AppendLine("<div id='divsumOrdersStatus'><div id='divOrderStatus' class='TSDashBoard ThirtyPerW LGBorder W98  draggable' >")
                sbOrderStatusHistory.AppendLine("<h4>INVESTIGATION ORDER STATUS <img src='../img/minimize16.png' class='DocMaximize FLR' data-value=""0""  title='Minimize View' /></h4>")
                sbOrderStatusHistory.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                sbOrderStatusHistory.AppendLine("<table class='TableData FS12 TableDataHover' cellspacing='0' cellpadding='5' style='width:100%;'>")
                sbOrderStatusHistory.AppendLine("<tr>")
                sbOrderStatusHistory.AppendLine("<td class='TableHead' style='width:5%;'>Sl#</td>")
                sbOrderStatusHistory.AppendLine("<td class='TableHead' style='width:25%;'>Description</td>")
                sbOrderStatusHistory.AppendLine("<td class='TableHead' style='width:15%;'>CPT Code</td>")
                sbOrderStatusHistory.AppendLine("<td class='TableHead' style='text-align: center;width:10%;'>Quantity</td>")
                If objSettingDto.ToothNoInvgst = "Y" Then
                    sbOrderStatusHistory.AppendLine("<td class='TableHead' style='width:5%;'>Tooth</td>")
                End If
                sbOrderStatusHistory.AppendLine("<td class='TableHead' style='width:30%;'>Remarks</td>")
                sbOrderStatusHistory.AppendLine("<td class='TableHead' style='width:10%;'>Status</td>")
                sbOrderStatusHistory.AppendLine("</tr>")
                Dim OrderStatusVisitSlNo As String
                OrderStatusCount = 0
                OrderStatusVisitSlNo = ""
                ' The rows collection is non-generic, so ItemOrder is typed Object. Its column
                ' lookups and comparisons are therefore resolved at run time.
                For Each ItemOrder In dtOrderHistory.Rows
                    OrderStatusCount = OrderStatusCount + 1
                    ' OrderStatusVisitSlNo starts as "", so the first row always opens a visit
                    ' heading. Setting the counter to 1 after the increment restarts numbering per
                    ' visit: visits 10, 10, 11 give serials 1, 2 and 1.
                    If OrderStatusVisitSlNo <> ItemOrder("VSC_SLNO") Then
                        ' The heading shows the visit date and time, the consult time, and the
                        ' encoded doctor alias and name. Its colspan is fixed at 7 whether or not
                        ' the Tooth column is present.
                        sbOrderStatusHistory.AppendLine("<tr><th colspan='7' class='subColortd' style='color: black;text-align:left;'>Visit Date :-" & objGenFun.GetDateString(ItemOrder.Item("Visittime"), "dd/MM/yyyy hh:mm:ss tt") & "")
                        sbOrderStatusHistory.AppendLine("&nbsp &nbsp  Consulted Time :- " & objGenFun.GetDateString(ItemOrder.Item("CONSULTTIME"), "hh:mm:ss tt") & "&nbsp &nbsp  Doctor :- " & HttpUtility.HtmlEncode(ItemOrder("DocSalutAlias").ToString()) & "." & HttpUtility.HtmlEncode(ItemOrder("DOC_NAME").ToString()) & "</th></tr>")
                        OrderStatusCount = 1
                    End If
                    sbOrderStatusHistory.AppendLine("<tr>")
                    sbOrderStatusHistory.AppendLine("<td class='TableData'>" & OrderStatusCount & "</td>")
                    ' When FutureDate holds a value, the description is followed by a red
                    ' "(Requested for ...)" note in day-first invariant format.
                    If IsDBNull(ItemOrder("FutureDate")) = False Then
                        sbOrderStatusHistory.AppendLine("<td class='TableData'><div style='min-width: 156px;white-space:pre-wrap;'>" & HttpUtility.HtmlEncode(ItemOrder("pdc_desc").ToString()) & "<span style='color:red;'> (Requested for " & CDate(ItemOrder("FutureDate")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & ")</span></div></td>")
                    Else
                        sbOrderStatusHistory.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(ItemOrder("pdc_desc").ToString()) & "</td>")
                    End If
                    sbOrderStatusHistory.AppendLine("<td class='TableData'><div style='min-width: 156px;white-space:pre-wrap;'>" + HttpUtility.HtmlEncode(ItemOrder("CPT").ToString()) + "</div></td>")
                    sbOrderStatusHistory.AppendLine("<td class='TableData'  style='text-align: center;'>" + HttpUtility.HtmlEncode(ItemOrder("Qty").ToString()) + "</td>")
                    If objSettingDto.ToothNoInvgst = "Y" Then
                        sbOrderStatusHistory.AppendLine("<td class='TableData'>" + HttpUtility.HtmlEncode(ItemOrder("Tooth").ToString()) + "</td>")
                    End If
                    sbOrderStatusHistory.AppendLine("<td style='white-space: pre-wrap;' class='TableData'>" + HttpUtility.HtmlEncode(ItemOrder("Remarks").ToString()) + "</td>")
                    ' Status is chosen as follows: tsc_checked "Y" shows Completed. Otherwise the
                    ' row shows Billed when bmc_slno is not DBNull or its text is non-empty, and
                    ' Pending in every other case. A DBNull tsc_checked falls through to the same
                    ' Billed/Pending test.
                    If IsDBNull(ItemOrder("tsc_checked")) = False Then
                        If ItemOrder("tsc_checked") = "Y" Then
                            sbOrderStatusHistory.AppendLine("<td style='white-space: pre-wrap;' class='TableData'>Completed</td>")
                        Else
                            If IsDBNull(ItemOrder("bmc_slno")) = False Or ItemOrder("bmc_slno").ToString() <> String.Empty Then
                                sbOrderStatusHistory.AppendLine("<td style='white-space: pre-wrap;' class='TableData'>Billed</td>")
                            Else
                                sbOrderStatusHistory.AppendLine("<td style='white-space: pre-wrap;' class='TableData'>Pending</td>")
                            End If
                        End If
                    Else
                        If IsDBNull(ItemOrder("bmc_slno")) = False Or ItemOrder("bmc_slno").ToString() <> String.Empty Then
                            sbOrderStatusHistory.AppendLine("<td style='white-space: pre-wrap;' class='TableData'>Billed</td>")
                        Else
                            sbOrderStatusHistory.AppendLine("<td style='white-space: pre-wrap;' class='TableData'>Pending</td>")
                        End If
                    End If
                    sbOrderStatusHistory.AppendLine("</tr>")
                    ' The visit key is recorded after the row, so the next row's comparison
                    ' decides whether a new heading starts.
                    OrderStatusVisitSlNo = ItemOrder("VSC_SLNO")
                Next
                sbOrderStatusHistory.AppendLine("</table>")
                sbOrderStatusHistory.AppendLine("</div>")
                ' This closes divOrderStatus and the outer divsumOrdersStatus wrapper.
                sbOrderStatusHistory.AppendLine("</div></div>")
            End If
            ' Returns "" when the history is empty, because nothing was appended.
            Return sbOrderStatusHistory.ToString()
        Catch ex As Exception
            Dim objGenFun As New GenFunction()
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                                   " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function
#End Region

End Class
