' Builds the HTML for a Prescriptions panel on a treatment board page and returns it as a string
' from a shared page web method. The method reads its inputs from a dictionary and fetches a
' patient's prescription rows through the treatment board business layer. It then walks the rows
' in order and groups consecutive rows that share a VSC_SLNO value under one header line showing
' visit time, consult time and doctor. Medicine rows become six-column table rows, and each
' group's other-advice text is written after its medicines. Any exception is logged and turned
' into an empty string, so an error looks the same to the caller as a patient with no
' prescriptions.
Imports Cylaza.Mediware.CAS.Core
Imports System.Web
Imports System.Web.Services

Partial Public Class EMR_TreatmentBoard
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Because of the WebMethod attribute on a Shared page function, client script can call this
    ''' method directly. It returns finished markup rather than data, so the caller only has to
    ''' insert the string into the page.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadPrescription(ByVal paramData As Dictionary(Of String, String)) As String
        Dim strPtNo As String
        Dim strVisitNo As String
        Dim strDoCode As String
        Dim strMultiVitals As String
        Dim mydata As String
        Dim strExpandCollapse As String
        Dim strDoctorCode As String
        Dim advice_Data As String
        Dim Slno_Row As String
        Dim consultDate As DateTime
        Dim visitdate As DateTime
        Dim visittime As DateTime
        Dim prevvisitdate As DateTime
        Dim docname As String
        Dim prevdocname As String
        Dim MyGen As GenFunction
        Dim strIsCapital As String
        Dim countrow As Integer
        Try
            Dim intRowCount As Integer
            Dim objTreatmentBoardBLL As New Cylaza.Mediware.CAS.Domain.TreatmentBoardBLL
            Dim dadvice As New DataSet
            Dim newadvice_noMC As New DataTable
            Dim dtPrescriptions As DataTable
            Dim drPrescriptions As DataRow()
            Dim sbcorse As New System.Text.StringBuilder
            MyGen = New GenFunction
            Dim countnotes As Integer
            strDoctorCode = ""
            ' Reading a missing key from the Dictionary indexer throws, and the outer catch turns
            ' that into an empty result. Only "presccapital" is optional.
            strPtNo = paramData("PtNo")
            strVisitNo = paramData("VisitNo")
            strDoCode = paramData("DoCode")
            strMultiVitals = paramData("MultiVitals")
            mydata = paramData("Mydata")
            strExpandCollapse = paramData("ExpandMode")
            ' RowCount arrives as a string and is converted implicitly to Integer. A non-numeric
            ' value throws into the outer catch. It limits how many visit groups are shown, and 0
            ' means no limit.
            intRowCount = paramData("RowCount")
            Dim intGroupCount As Integer = 0
            Dim generalinst As String = ""

            Dim existadvice As Boolean = False
            ' The doctor filter is applied only when Mydata is "Y". Otherwise an empty code is
            ' passed, so the lookup is not narrowed to the requesting doctor.
            If mydata = "Y" Then
                strDoctorCode = strDoCode
            End If
            strIsCapital = "N"
            ' When the "presccapital" key is absent, the KeyNotFoundException is swallowed and
            ' strIsCapital keeps "N", which turns on proper-casing of medicine names.
            Try
                strIsCapital = paramData("presccapital")
            Catch ex As Exception

            End Try
            Dim advicecount As Long = 0

            dtPrescriptions = objTreatmentBoardBLL.GetPrescriptionDetails(strPtNo, strDoctorCode, "")

            Slno_Row = ""
            docname = ""
            advice_Data = ""
            countnotes = 0
            visitdate = Nothing
            visittime = Nothing
            consultDate = Nothing
            prevdocname = ""
            intGroupCount = 0
            prevvisitdate = Nothing

            Dim inti As Integer = 1
            ' Select() with no filter returns every row in table order. Grouping depends on that
            ' order, because a group ends as soon as VSC_SLNO changes from one row to the next.
            drPrescriptions = dtPrescriptions.Select()

            If drPrescriptions.Length > 0 Then

                If dtPrescriptions.Rows.Count > 0 Then
                    ' ExpandMode "Y" renders the maximized layout (W98 class, minimize icon). Any
                    ' other value renders the compact layout, with a maximize icon and the table
                    ' height set to 85%.
                    If strExpandCollapse = "Y" Then
                        sbcorse.AppendLine("<div id='divPresc' class='TSDashBoard ThirtyPerW LGBorder  draggable W98'>")
                        sbcorse.AppendLine("<h4 class='clsDragico'>Prescriptions<img src='../img/minimize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Minimize View' />")
                        sbcorse.AppendLine("</h4>")
                        sbcorse.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'><table style='width:100%;'  class='TableData FS12 TableDataHover' cellspacing='0' cellpadding='5' >")
                    Else
                        sbcorse.AppendLine("<div id='divPresc' class='TSDashBoard ThirtyPerW LGBorder  draggable'>")
                        sbcorse.AppendLine("<h4 class='clsDragico'>Prescriptions<img src='../img/maximize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Maximize View'/></h4>")
                        sbcorse.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'><table  style='width:100%;height:85%;' class='TableData FS12 TableDataHover' cellspacing='0' cellpadding='5'>")
                    End If
                    sbcorse.AppendLine("<tr>")
                    sbcorse.AppendLine("<td class='TableHead'>Sl#</td>")
                    sbcorse.AppendLine("<td class='TableHead'>Medicine</td>")
                    sbcorse.AppendLine("<td class='TableHead'>Frequency</td>")
                    sbcorse.AppendLine("<td class='TableHead'>Period</td>")
                    sbcorse.AppendLine("<td class='TableHead'>Remarks</td>")
                    sbcorse.AppendLine("<td class='TableHead'>Total Qty</td>")
                    sbcorse.AppendLine("</tr>")
                    countrow = 0
                    ' countnotes holds the total row count, so "countnotes = countrow" further
                    ' down is true only on the last row.
                    countnotes = drPrescriptions.Length
                End If

                For Each dr As DataRow In drPrescriptions
                    countrow = countrow + 1
                    ' A change in VSC_SLNO starts a new visit group. Advice still pending from the
                    ' previous group is written out first. Clearing prevvisitdate makes the next
                    ' check write a new group header, and clearing consultDate keeps the previous
                    ' group's consult time out of it.
                    If countrow > 1 And Slno_Row <> dr("VSC_SLNO").ToString Then
                        If advice_Data <> "" Then
                            sbcorse.AppendLine("<tr>")
                            sbcorse.AppendLine("<td colspan=6 style='font-weight: bold;'class='TableData'>Other Advice</td>")
                            sbcorse.AppendLine("</tr>")
                            sbcorse.AppendLine("<tr>")
                            sbcorse.AppendLine("<td colspan=6 style='text-align: right; 'class='TableData'>")
                            sbcorse.AppendLine("<article style='word-wrap: break-word;'>")
                            sbcorse.AppendLine(HttpUtility.HtmlEncode(advice_Data))
                            sbcorse.AppendLine("</article>")
                            sbcorse.AppendLine("</td>")
                            sbcorse.AppendLine("</tr>")
                        End If
                        prevvisitdate = Nothing
                        consultDate = Nothing
                        prevdocname = ""
                    End If

                    ' When these columns are null, the values from the previous row are kept (the consult
                    ' time only within its group).
                    If (IsDBNull(dr("VSD_DATE")) = False) Then
                        visitdate = dr("VSD_DATE")
                    End If

                    If (IsDBNull(dr("VisitTime")) = False) Then
                        visittime = dr("VisitTime")
                    End If

                    If (IsDBNull(dr("CONSULTTIME")) = False) Then
                        consultDate = dr("CONSULTTIME")
                    End If

                    ' Doctor and OTHERADV are read fresh on every row and are not carried over.
                    ' Advice that is still pending is therefore replaced by the next row's value
                    ' unless it was already written out or flushed at a group change.
                    docname = IIf(IsDBNull(dr("Doctor")) = True, "", dr("Doctor"))
                    advice_Data = IIf(IsDBNull(dr("OTHERADV")) = True, "", dr("OTHERADV"))
                    Slno_Row = dr("VSC_SLNO").ToString
                    ' A header is written only while prevvisitdate is still at its default, which
                    ' means once per group, and only for rows that carry a medicine or advice. If
                    ' no VSD_DATE has been seen yet, prevvisitdate stays at the default and the
                    ' next qualifying row writes another header.
                    If prevvisitdate = Nothing And (IsDBNull(dr("MedicineName")) = False Or advice_Data <> "") Then
                        intGroupCount += 1
                        ' The group count goes up before the limit check. With RowCount 2, the
                        ' third header triggers Exit For, so that group is never started, and the
                        ' table is still closed after the loop.
                        If intGroupCount > intRowCount And intRowCount <> 0 Then
                            Exit For
                        End If
                        sbcorse.AppendLine("<tr class='subColortd' style='text-align: left;'>")
                        sbcorse.AppendLine("<td colspan=6 style='text-align: left; font-weight: bold;'class='TableData'>")
                        ' visitdate only decides whether this line appears. The value printed is
                        ' visittime, with both date and time.
                        If visitdate <> Nothing Then
                            sbcorse.AppendLine("Visit Date :- " & MyGen.GetDateString(visittime, "dd/MM/yyyy hh:mm:ss tt"))
                        End If

                        If consultDate <> Nothing Then
                            sbcorse.AppendLine("&nbsp &nbsp Consulted Time :- " & MyGen.GetDateString(consultDate, "hh:mm:ss tt"))
                        End If
                        sbcorse.AppendLine("&nbsp &nbsp Doctor :- " & HttpUtility.HtmlEncode(docname) & "</td>") 'Doc Name
                        sbcorse.AppendLine("</tr>")
                        ' Storing visitdate here suppresses further headers until the next
                        ' VSC_SLNO change clears it again.
                        prevvisitdate = visitdate
                        prevdocname = docname
                        ' Restarts the serial number for each group. inti also goes up on rows
                        ' without a medicine, so numbers can skip after advice-only rows.
                        inti = 1
                    End If

                    If Not IsDBNull(dr("MedicineName")) Then
                        sbcorse.AppendLine("<tr>")
                        ' A red "E" is added after the serial number when ExternalMedicine is "Y".
                        sbcorse.AppendLine("<td class='TableData'>" & CStr(inti) & IIf(dr("ExternalMedicine") = "Y", "<span style='color:red;text-align:right;font-weight:bold;'> E </span>", "") & "</td>")
                        If Not IsDBNull(dr("MedicineName")) Then
                            If strIsCapital = "Y" Then
                                sbcorse.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("MedicineName"))) & "</td>")
                            Else
                                ' ProperCase capitalizes the first letter of each word and
                                ' lowercases the rest, so "PARACETAMOL TABLET" becomes
                                ' "Paracetamol Tablet".
                                sbcorse.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(StrConv(dr("MedicineName"), VbStrConv.ProperCase)) & "</td>")
                            End If
                        End If

                        ' MultiFrequency is used only when it has a value and FlagMultiFreq is
                        ' "Y". In every other case the plain Frequency column is shown, or an
                        ' empty cell when that is null.
                        If Not IsDBNull(dr("MultiFrequency")) AndAlso dr("FlagMultiFreq") = "Y" Then
                            sbcorse.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr("MultiFrequency")) = True, "", dr("MultiFrequency")))) & "</td>")
                        Else
                            sbcorse.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr("Frequency")) = True, "", dr("Frequency")))) & "</td>")
                        End If

                        ' An empty cell is written when the period is null, so every medicine row
                        ' keeps six cells and lines up with the header.
                        If Not IsDBNull(dr("PeriodTypeDesc")) Then
                            sbcorse.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr("PeriodTypeDesc")) = True, "", dr("PeriodTypeDesc")))) & "</td>")
                        Else
                            sbcorse.AppendLine("<td class='TableData'></td>")
                        End If

                        sbcorse.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr("Remarks")) = True, "", dr("Remarks")))) & "</td>")
                        sbcorse.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr("Total_Qty")) = True, "", dr("Total_Qty")))) & "</td>")
                        sbcorse.AppendLine("</tr>")

                    End If
                    ' Advice is written on the last row, or on a row with no medicine, which is an
                    ' advice-only row. Advice on other medicine rows waits for the group-change
                    ' flush at the top of the loop.
                    If (countnotes = countrow Or IsDBNull(dr("MedicineName"))) AndAlso advice_Data <> "" Then
                        sbcorse.AppendLine("<tr>")
                        sbcorse.AppendLine("<td colspan=6 style='font-weight: bold;'class='TableData'>Other Advice</td>")
                        sbcorse.AppendLine("</tr>")
                        sbcorse.AppendLine("<tr>")
                        sbcorse.AppendLine("<td colspan=6 style='text-align: right; 'class='TableData'>")
                        sbcorse.AppendLine("<article style='word-wrap: break-word;'>")
                        ' Encoding happens before the line breaks are swapped, so the inserted <br
                        ' /> tags are the only markup in the advice text. CRLF is replaced first
                        ' so that one break does not become two.
                        sbcorse.AppendLine(HttpUtility.HtmlEncode(advice_Data).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                        sbcorse.AppendLine("</article>")
                        sbcorse.AppendLine("</td>")
                        sbcorse.AppendLine("</tr>")
                        ' Clearing the advice here stops the group-change flush from writing the
                        ' same text a second time.
                        advice_Data = ""
                    End If

                    inti += 1
                Next
                sbcorse.AppendLine("</table>")
                sbcorse.AppendLine("</div></div>")
            End If

            ' When the query returns no rows, nothing has been appended and an empty string is
            ' returned.
            Return sbcorse.ToString
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL, and the caller receives an empty string instead of an error.
            MyGen = New GenFunction
            MyGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try

    End Function

End Class
