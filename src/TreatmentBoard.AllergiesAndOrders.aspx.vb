Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Domain

Partial Class EMR_TreatmentBoard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the allergies panel as an HTML fragment: drug allergies, then other allergies grouped
    ''' by type, then a note from the first row of the empty category. It returns an empty string
    ''' when all three queries are empty or anything throws; every paramData key read below must be
    ''' present, or KeyNotFoundException ends in the Catch.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function LoadAllergies(paramData As Dictionary(Of [String], [String])) As String
        Try
            Dim objTreatmentBoardBLL As New TreatmentBoardBLL
            Dim objds As New DataSet
            Dim objdt As New DataTable
            Dim objTable As DataTable
            Dim sbPatientAllergies As New Text.StringBuilder
            Dim strDateformat As String
            Dim objGenFun As New GenFunction
            Dim strDoctorCode = ""

            Dim strPtNo = paramData("PtNo")
            Dim strVisitNo = paramData("VisitNo")
            Dim strDoctorID = paramData("DoCode")
            Dim strMulvis = paramData("MultiVitals")
            Dim strMydata = paramData("Mydata")
            Dim strExpandMode = paramData("ExpandMode")
            ' RowCount is converted implicitly from text, so a non-numeric value throws into the
            ' Catch; it caps each list separately, and 0 means no cap beyond the 50 rows each
            ' query reads.
            Dim intRowCount As Int32 = paramData("RowCount")
            Dim strChitID As Integer = 0
            Dim strPdcCode As String = ""

            If strMydata = "Y" Then
                strDoctorCode = strDoctorID
            End If

            Dim objAllergiesBLL As AllergiesBLL = New AllergiesBLL
            Dim objDt_Allergy_Other As New DataTable()
            Dim objdr As DataRow
            Dim Counter As Integer = 1
            Dim intparentid As Integer
            Dim dtallergy_NKA As DataTable
            'Load Allergies 
            objdt = objAllergiesBLL.RetrieveAsDt(strPtNo, 50, "D") 'Added to rectify allergies repeating.
            ' Each query reads at most 50 rows, newest entered first: D for drug allergies, X for
            ' the allergies shown by type, and the empty category for the final note.
            objDt_Allergy_Other = objAllergiesBLL.RetrieveAsDt(strPtNo, 50, "X")
            dtallergy_NKA = New DataTable()
            dtallergy_NKA = objAllergiesBLL.RetrieveAsDt(strPtNo, 50, "")

            ' The opening markup is written only when some table has rows, and the identical test
            ' at the end closes it, so the two stay paired and a patient with no rows gets an
            ' empty string.
            If objdt.Rows.Count > 0 Or objDt_Allergy_Other.Rows.Count > 0 Or dtallergy_NKA.Rows.Count > 0 Then
                ' ExpandMode Y adds the HAW98 class and a minimise icon; any other value gives the
                ' maximise icon.
                If strExpandMode = "Y" Then
                    sbPatientAllergies.AppendLine("<div id='divAllerg' class='TSDashBoard ThirtyPerW LGBorder  draggable HAW98'>")
                    sbPatientAllergies.AppendLine("<h4 class='clsDragico'>Allergies<img src='../img/minimize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Minimize View' />")
                    sbPatientAllergies.AppendLine("</h4>")
                Else
                    sbPatientAllergies.AppendLine("<div id='divAllerg' class='TSDashBoard ThirtyPerW LGBorder  draggable'>")
                    sbPatientAllergies.AppendLine("<h4 class='clsDragico'>Allergies<img src='../img/maximize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Maximize View'/></h4>")
                End If
                ' This DashContent div is closed by the first of the two closing divs at the end.
                sbPatientAllergies.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
            End If

            If objdt.Rows.Count > 0 Then
                sbPatientAllergies.AppendLine("<div class='SubText'> Drug Allergies </div><br />")
            End If

            Counter = 1
            ' DataRow column lookups fall back to a case-insensitive match when no exact name
            ' exists, so these names need only match the query's columns ignoring case.
            For Each objdr In objdt.Rows
                ' The name is built first, then proper-cased, then encoded: GenericName ASPIRIN
                ' with MedicineItem TAB 75 prints "1. Aspirin (Tab 75) ", and a null MedicineItem
                ' drops the parentheses.
                sbPatientAllergies.AppendLine("<article>" & Counter & ". " & Web.HttpUtility.HtmlEncode(StrConv(objdr("GenericName") & IIf(IsDBNull(objdr("MedicineItem")), "", " (" & objdr("MedicineItem") & ") "), VbStrConv.ProperCase)) & "</article>")
                If Counter = intRowCount And intRowCount <> 0 Then
                    Exit For
                End If
                Counter = Counter + 1
            Next
            ' Counter restarts at 1 before each type group below, so each group writes its header
            ' on its first match and numbers its lines from 1.
            Counter = 1
            ''============Load Other Allergies Type Enviromental=========================================

            For Each objdr_Other As DataRow In objDt_Allergy_Other.Rows

                ' The X rows are scanned once per type code, E here and then F, P, S and O, so
                ' rows come out grouped by type in that order, and a row with any other code is
                ' not shown.
                If objdr_Other("ALLERGYTYPE") = "E" Then
                    If Counter = 1 Then
                        ' The header is the joined allergy_types name, encoded; a row with no
                        ' matching type gives an empty header.
                        sbPatientAllergies.AppendLine("<div class='SubText'> " & Web.HttpUtility.HtmlEncode(objdr_Other("ALGYTYPE").ToString()) & " </div><br />")
                    End If
                    sbPatientAllergies.AppendLine("<article>" & Counter & ". " & Web.HttpUtility.HtmlEncode(StrConv(objdr_Other("OtherAllergy"), VbStrConv.ProperCase)) & "</article>")
                    ' The cap counts lines within this group only, so RowCount 2 can still show
                    ' two lines in each of the five groups.
                    If Counter = intRowCount And intRowCount <> 0 Then
                        Exit For
                    End If
                    Counter = Counter + 1
                End If
            Next

            ''============Load Other Allergies Type Foods===================================================
            Counter = 1

            For Each objdr_Other As DataRow In objDt_Allergy_Other.Rows

                ' Same scan for code F; the reset Counter makes its header independent of whether
                ' the E group printed anything.
                If objdr_Other("ALLERGYTYPE") = "F" Then
                    If Counter = 1 Then
                        sbPatientAllergies.AppendLine("<div class='SubText'> " & Web.HttpUtility.HtmlEncode(objdr_Other("ALGYTYPE").ToString()) & " </div><br />")
                    End If
                    sbPatientAllergies.AppendLine("<article>" & Counter & ". " & Web.HttpUtility.HtmlEncode(StrConv(objdr_Other("OtherAllergy"), VbStrConv.ProperCase)) & "</article>")
                    If Counter = intRowCount And intRowCount <> 0 Then
                        Exit For
                    End If
                    Counter = Counter + 1
                End If
            Next

            ''============Load Other Allergies Type Pollen===============================================
            Counter = 1

            For Each objdr_Other As DataRow In objDt_Allergy_Other.Rows

                ' A type with no rows writes neither header nor lines, as in the groups above.
                If objdr_Other("ALLERGYTYPE") = "P" Then
                    If Counter = 1 Then
                        sbPatientAllergies.AppendLine("<div class='SubText'> " & Web.HttpUtility.HtmlEncode(objdr_Other("ALGYTYPE").ToString()) & " </div><br />")
                    End If
                    sbPatientAllergies.AppendLine("<article>" & Counter & ". " & Web.HttpUtility.HtmlEncode(StrConv(objdr_Other("OtherAllergy"), VbStrConv.ProperCase)) & "</article>")
                    If Counter = intRowCount And intRowCount <> 0 Then
                        Exit For
                    End If
                    Counter = Counter + 1
                End If
            Next

            ''===============Load Other Allergies Type STD=================================================
            Counter = 1

            For Each objdr_Other As DataRow In objDt_Allergy_Other.Rows

                If objdr_Other("ALLERGYTYPE") = "S" Then
                    If Counter = 1 Then
                        sbPatientAllergies.AppendLine("<div class='SubText'> " & Web.HttpUtility.HtmlEncode(objdr_Other("ALGYTYPE").ToString()) & " </div><br />")
                    End If
                    sbPatientAllergies.AppendLine("<article>" & Counter & ". " & Web.HttpUtility.HtmlEncode(StrConv(objdr_Other("OtherAllergy"), VbStrConv.ProperCase)) & "</article>")
                    If Counter = intRowCount And intRowCount <> 0 Then
                        Exit For
                    End If
                    Counter = Counter + 1
                End If
            Next

            ''=================Load Other Allergies Type Other=================================================
            Counter = 1

            For Each objdr_Other As DataRow In objDt_Allergy_Other.Rows

                If objdr_Other("ALLERGYTYPE") = "O" Then
                    If Counter = 1 Then
                        sbPatientAllergies.AppendLine("<div class='SubText'> " & Web.HttpUtility.HtmlEncode(objdr_Other("ALGYTYPE").ToString()) & " </div><br />")
                    End If
                    sbPatientAllergies.AppendLine("<article>" & Counter & ". " & Web.HttpUtility.HtmlEncode(StrConv(objdr_Other("OtherAllergy"), VbStrConv.ProperCase)) & "</article>")
                    If Counter = intRowCount And intRowCount <> 0 Then
                        Exit For
                    End If
                    Counter = Counter + 1
                End If
            Next

            ''59522  - start
            If dtallergy_NKA IsNot Nothing Then
                If dtallergy_NKA.Rows.Count > 0 Then

                    Counter = Counter + 1
                    ' Only the first row of the empty category is read: OTHERALLERGY equal to NKA
                    ' in any letter case prints No Known Allergies, a null prints an empty
                    ' article, and other text prints encoded.
                    If Not IsDBNull(dtallergy_NKA.Rows(0)("OTHERALLERGY")) AndAlso dtallergy_NKA.Rows(0)("OTHERALLERGY").ToString().ToUpper() = "NKA" Then
                        ' The article is left open; the closing block adds " </article>" under the
                        ' same row-count test that opened it.
                        sbPatientAllergies.Append("<article>No Known Allergies")
                    Else
                        sbPatientAllergies.Append("<article>" & Web.HttpUtility.HtmlEncode(dtallergy_NKA.Rows(0)("OTHERALLERGY").ToString()))
                    End If
                End If
            End If
            ''59522 - end

            If objdt.Rows.Count > 0 Or objDt_Allergy_Other.Rows.Count > 0 Or dtallergy_NKA.Rows.Count > 0 Then
                If dtallergy_NKA.Rows.Count > 0 Then
                    sbPatientAllergies.AppendLine(" </article>")
                End If
                ' The first div closes DashContent and the second the outer panel opened at the
                ' top.
                sbPatientAllergies.AppendLine("</div>")
                sbPatientAllergies.AppendLine("</div>")

            End If
            Return sbPatientAllergies.ToString
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            ' The error is logged with the method name and request URL, and the caller gets an
            ' empty string, the same result as a patient with no allergies.
            objGenFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the orders panel from the patient's investigations, one table row per order and a
    ''' heading row for each visit. It returns an empty string when there are none or anything
    ''' throws, and reads the same paramData keys as LoadAllergies.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function LoadOrders(paramData As Dictionary(Of [String], [String])) As String
        Try
            Dim objTreatmentBoardBLL As New TreatmentBoardBLL
            Dim objds As New DataSet
            Dim objdt As New DataTable
            Dim sbPatientOrders As New Text.StringBuilder
            Dim strDateformat As String
            Dim objGenFun As New GenFunction
            Dim strDoctorCode As String = ""

            Dim strPtno = paramData("PtNo")
            Dim strVisitNo = paramData("VisitNo")
            Dim strDoctorID = paramData("DoCode")
            Dim strMulvis = paramData("MultiVitals")
            Dim strMydata = paramData("Mydata")
            Dim strExpandMode = paramData("ExpandMode")
            ' Here RowCount caps visits rather than lines: 0 shows every visit.
            Dim intRowCount As Int32 = paramData("RowCount")
            Dim strChitID As Integer = 0
            Dim strPdcCode As String = ""

            Dim Isdata As Boolean = False
            ' With Mydata Y only visits of DoCode are listed; otherwise the empty code makes the
            ' query match every doctor.
            If strMydata = "Y" Then
                strDoctorCode = strDoctorID
            End If

            ' Rows come newest visit first with a visit's orders adjacent, which the grouping loop
            ' below relies on.
            objdt = objTreatmentBoardBLL.LoadInvestigations(strPtno, strDoctorCode, "")
            If objdt.Rows.Count > 0 Then

                ' Expanded mode adds W98 and a plain table; the collapsed table gets the TableData
                ' classes and 85% height.
                If strExpandMode = "Y" Then
                    sbPatientOrders.AppendLine("<div id='divOrder' class='TSDashBoard ThirtyPerW LGBorder  draggable W98'>")
                    sbPatientOrders.AppendLine("<h4 class='clsDragico'>Orders<img src='../img/minimize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Minimize View' />")
                    sbPatientOrders.AppendLine("</h4>")
                    sbPatientOrders.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'><table  style='width:100%;' callpadding='5' cellspacing='0' >")
                Else
                    sbPatientOrders.AppendLine("<div id='divOrder' class='TSDashBoard ThirtyPerW LGBorder  draggable'>")
                    sbPatientOrders.AppendLine("<h4 class='clsDragico'>Orders<img src='../img/maximize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Maximize View'/></h4>")
                    sbPatientOrders.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'><table  style='width:100%;height:85%;' class='TableData FS12 TableDataHover' cellspacing='0' cellpadding='5'>")
                End If

                ' The header row has four cells, matching the four cells written for each order.
                sbPatientOrders.AppendLine("<tr>")
                sbPatientOrders.AppendLine("<td class='TableHead' style='width: 2%;'>Sl#</td>")
                sbPatientOrders.AppendLine("<td class='TableHead' style='width: 40%;'>Description</td>")
                sbPatientOrders.AppendLine("<td class='TableHead'  style='width:10%;text-align:center;' >Quantity</td>")
                sbPatientOrders.AppendLine("<td  class='TableHead' style='white-space: pre-wrap;width:48%;'>Remarks</td>")
                sbPatientOrders.AppendLine("</tr>")
                ' counter numbers orders within a visit, intVisitCount counts visit headings
                ' written, and strVisitSlNo holds the previous row's visit key, empty before the
                ' first row.
                Dim counter As Integer = 0
                Dim intVisitCount As Int32 = 0
                Dim strVisitSlNo As String = ""
                For Each objdr As DataRow In objdt.Rows
                    ' A new VSC_SLNO, the visit's opn_key as text, starts a visit heading; the
                    ' empty start value makes the first row start one.
                    If strVisitSlNo <> objdr("VSC_SLNO") Then
                        ' The cap is checked before a heading is written, so RowCount 2 prints
                        ' every order of the two newest visits and exits on the first row of a
                        ' third.
                        If intVisitCount = intRowCount And intRowCount <> 0 Then
                            Exit For
                        End If
                        intVisitCount = intVisitCount + 1

                        ' Visit time prints as day/month/year with 12-hour time and seconds; a
                        ' null time gives an empty string through GetDateString.
                        sbPatientOrders.AppendLine("<tr><th colspan='5' class='subColortd' style='color: black;text-align:left;'>Visit Date :-" & objGenFun.GetDateString(objdr("Visittime"), "dd/MM/yyyy hh:mm:ss tt") & "")
                        ' The doctor shows as salutation alias, a dot, then name, each encoded
                        ' separately.
                        sbPatientOrders.AppendLine("&nbsp &nbsp  Consulted Time :- " & objGenFun.GetDateString(objdr("CONSULTTIME"), "hh:mm:ss tt") & "&nbsp &nbsp  Doctor :- " & Web.HttpUtility.HtmlEncode(objdr("DocSalutAlias").ToString()) & "." & Web.HttpUtility.HtmlEncode(objdr("DOC_NAME").ToString()) & "</th></tr>")
                        ' counter is reset so each visit numbers its orders from 1.
                        counter = 0
                    End If
                    counter = counter + 1
                    sbPatientOrders.AppendLine("<tr>")
                    sbPatientOrders.AppendLine("<td class='TableData' >" & counter & "</td>")

                    ' FUTUREREQUEST is the text "true" only when a future date exists, and AndAlso
                    ' stops before comparing a null; such orders get a red note with the
                    ' DD/MM/YYYY date from the query.
                    If Not IsDBNull(objdr("FUTUREREQUEST")) AndAlso objdr("FUTUREREQUEST") = "true" AndAlso Not IsDBNull(objdr("Future_date")) Then
                        sbPatientOrders.AppendLine("<td class='TableData' style='text-align:left;'><div style='white-space:pre-wrap;min-width:250px;word-break: break-word;'>" & Web.HttpUtility.HtmlEncode(StrConv(objdr("PDC_DESC"), VbStrConv.ProperCase)) & "<span style='color:red;'> (Requested for " & Web.HttpUtility.HtmlEncode(CStr(objdr("Future_date"))) & ")</span></div></td>")
                    Else
                        sbPatientOrders.AppendLine("<td class='TableData' style='text-align:left;white-space: pre-wrap;'>" & Web.HttpUtility.HtmlEncode(StrConv(objdr("PDC_DESC"), VbStrConv.ProperCase)) & "</td>")
                    End If


                    ' Qty and Remarks go through ToString, so nulls print as empty cells.
                    sbPatientOrders.AppendLine("<td class='TableData' style='text-align:center;' >" & Web.HttpUtility.HtmlEncode(objdr("Qty").ToString()) & "</td>")
                    sbPatientOrders.AppendLine("<td style='white-space: pre-wrap;' class='TableData'>" & Web.HttpUtility.HtmlEncode(objdr("Remarks").ToString()) & "</td>")

                    sbPatientOrders.AppendLine("</tr>")

                    ' Recorded after the row so the next row compares against this visit.
                    strVisitSlNo = objdr("VSC_SLNO")

                Next
                sbPatientOrders.AppendLine("</table>")
                sbPatientOrders.AppendLine("</div></div>")

            End If

            Return sbPatientOrders.ToString
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            ' Logged like LoadAllergies; the caller cannot tell an error from a patient without
            ' orders.
            objGenFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

End Class
