Imports System.Web.Services
Imports System.Web.Script.Services
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data
Imports System.Web
Imports System.IO
Imports System.IO.MemoryStream
Imports System.Activities.Expressions
Imports System.Activities.Statements
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Linq

Partial Class EMR_TreatmentBoard
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Turns a patient's stored vital-sign records into an HTML fragment for the treatment board's
    ''' vitals panel and returns it as a string through a page web method. The method reads its
    ''' inputs from the posted dictionary, loads the hospital settings and the vitals table, and
    ''' then writes one table row per measure in a fixed order (temperature, pulse, respiration,
    ''' blood pressure, SpO2, weight, height, BMI, BSA, HR, head circumference, birth weight, CRT,
    ''' blood glucose). Each row has a grey label cell followed by one cell per record whose value
    ''' is above zero, newest first, with at most 50 cells. Most measures also check the value
    ''' against panic minimum and maximum columns on the same record and show it in red when it
    ''' falls outside that range. An empty vitals table yields an empty string, and any exception is
    ''' logged and also yields an empty string, so the caller cannot tell these two cases apart.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadVital(ByVal paramData As Dictionary(Of String, String)) As String
        Try
            ' Every key read below must be present in paramData, because Dictionary.Item throws on
            ' a missing key; the Catch block then logs the error and the method returns an empty
            ' string.
            Dim ptNo As String, visitNo As String, doCode As String, MultiVitals As String, Mydata As String, expandMode As String

            Dim objTreatmentBoardBLL As New TreatmentBoardBLL()
            Dim dtSet As New Data.DataSet
            Dim dt As New Data.DataTable
            Dim strBuilder As New System.Text.StringBuilder
            ' Formats each entry date and, in the Catch block, writes to the log through a second
            ' instance, since this one is out of scope there.
            Dim gfn As New GenFunction
            ' Replaced by the settings fetched below; the only setting used here is the default
            ' temperature unit.
            Dim hsDto As New HospitalSettingsDto
            Dim objSetBll As New SettingsBLL
            ' Stays empty unless the caller asks for only its own data, and it is passed to
            ' RetrieveVitals as the doctor filter.
            Dim strDoctorCode As String = ""
            Dim RowCount As Integer

            ptNo = paramData.Item("PtNo")
            visitNo = paramData.Item("VisitNo")
            doCode = paramData.Item("DoCode")
            MultiVitals = paramData.Item("MultiVitals")
            Mydata = paramData.Item("Mydata")
            expandMode = paramData.Item("ExpandMode")
            ' CInt throws on a missing or non-numeric value, so a bad RowCount also ends in the
            ' Catch block and an empty result.
            RowCount = CInt(paramData.Item("RowCount"))

            ' One counter is shared by every measure section below and limits each section to 50
            ' cells; it is reset to zero before each section starts.
            Dim cnt As Integer = 0
            Dim CurDate As String = ""
            Dim flg As Boolean = False

            ' Only the exact value "Y" narrows the query to the given doctor code; any other
            ' value, including "y", leaves the doctor argument empty.
            If Mydata = "Y" Then
                strDoctorCode = doCode
            End If

            dt.Reset()
            cnt = 0
            ' Loaded before any HTML is built because every temperature cell reads
            ' DefaultUnitOfTemp from it.
            hsDto = objSetBll.GetHospitalSettings()
            ' The query is made with the patient number and the optional doctor code only; the
            ' visit number is not passed, so records are not limited to one visit here.
            dt = objTreatmentBoardBLL.RetrieveVitals(ptNo, strDoctorCode, "", "", "")

            ' With no records, nothing at all is appended, so strBuilder stays empty and the
            ' method returns an empty string rather than an empty panel.
            If dt.Rows.Count > 0 Then
                ' An empty filter returns every row; sorting by ENT_DATE descending and taking the
                ' first row gives the newest record, which is used only to decide whether the
                ' table is written.
                Dim drw As DataRow = dt.[Select]("", "ENT_DATE desc").FirstOrDefault

                ' ExpandMode "Y" gives the wide W98 class and any other value gives ThirtyPerW;
                ' data-count holds the total number of records returned, not the number of cells
                ' shown, which is capped per measure.
                strBuilder.AppendLine("<div id='divsumVital'><div id='divVital' class='TSDashBoard " & IIf(expandMode = "Y", "W98", "ThirtyPerW") & " LGBorder  draggable' data-count='" & dt.Rows.Count & "'>")
                ' The header and its minimize icon are written even when the table is skipped, so
                ' the panel keeps its title bar.
                strBuilder.AppendLine("<h4 class='clsDragico'>Vitals<img src='../img/minimize16.png' border='0' class='DocMaximize FLR clsClkIco' title='Minimize View'/></h4>")
                ' The table and every measure row are nested inside this check, so they appear
                ' only when a newest record was found.
                If Not drw Is Nothing Then
                    strBuilder.AppendLine("<table style='width:100%;'>")

                    ' The row is written only when at least one record has a positive temperature;
                    ' in a DataTable filter a NULL value fails the comparison, so records with no
                    ' temperature are left out too.
                    If dt.Select("TEMPERATURE>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>Temperature</sub></td>")
                        ' Records arrive newest first, so when there are more than 50, the 50 most
                        ' recent readings are shown and the older ones are dropped.
                        For Each dr As DataRow In dt.[Select]("TEMPERATURE>0", "ENT_DATE desc")
                            ' The check runs before the increment: after 50 cells cnt is 50, so
                            ' the 51st record exits the loop. Setting cnt back to zero here only
                            ' matters for the next section, which resets it anyway.
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' The range test runs only when the reading and both panic limits are
                            ' above zero; if either limit is zero, empty or non-numeric, the
                            ' reading is shown plainly with no range check.
                            If Not IsDBNull(dr("TEMPERATURE")) AndAlso Val(dr("TEMPERATURE")) > 0 AndAlso Val(dr("TEMP_PANIC_MIN")) > 0 AndAlso Val(dr("TEMP_PANIC_MAX")) > 0 Then
                                ' The limits are exclusive: with TEMP_PANIC_MIN 35 and
                                ' TEMP_PANIC_MAX 39, a reading of 39.5 is red while 39 is not,
                                ' because neither comparison is true at the exact limit.
                                If Val(dr("TEMPERATURE")) < Val(dr("TEMP_PANIC_MIN")) Or Val(dr("TEMPERATURE")) > Val(dr("TEMP_PANIC_MAX")) Then
                                    ' The small top-aligned "O" label acts as the degree mark, and
                                    ' the unit letter is F only when the hospital's default unit
                                    ' is exactly "F"; any other setting prints C. Dates use a
                                    ' 12-hour clock with AM/PM.
                                    strBuilder.AppendLine(If(Val(dr("TEMPERATURE")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b style='color:red;'> " & dr("TEMPERATURE") & "<label style='font-size:8px;display:inline-block;vertical-align:top;'> O</label> " & IIf(hsDto.DefaultUnitOfTemp = "F", "F", "C") & "</b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("TEMPERATURE")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b> " & dr("TEMPERATURE") & "<label style='font-size:8px;display:inline-block;vertical-align:top;'> O</label> " & IIf(hsDto.DefaultUnitOfTemp = "F", "F", "C") & "</b></td>", ""))
                                End If
                            Else
                                ' Written when no usable panic range exists for this record; the
                                ' Val check keeps the output consistent with the row filter, since
                                ' the filter already passes only positive values.
                                strBuilder.AppendLine(If(Val(dr("TEMPERATURE")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b> " & dr("TEMPERATURE") & "<label style='font-size:8px;display:inline-block;vertical-align:top;'> O</label> " & IIf(hsDto.DefaultUnitOfTemp = "F", "F", "C") & "</b></td>", ""))
                            End If
                        Next
                        ' All cells for a measure, including its label cell, sit in this single
                        ' table row, so the readings run across the row instead of stacking down
                        ' the page.
                        strBuilder.AppendLine("</tr>")
                    End If


                    ' Resetting here matters: if the temperature section ended with fewer than 50
                    ' cells, say 30, the leftover count would carry over and the equality test
                    ' would stop pulse after only 20 cells.
                    cnt = 0
                    If dt.Select("PULSE>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>Pulse</sub></td>")
                        For Each dr As DataRow In dt.[Select]("PULSE>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' Same rule as temperature, using PULSE_PANIC_MIN and PULSE_PANIC_MAX
                            ' from the same record, so each record can carry its own limits.
                            If Not IsDBNull(dr("PULSE")) AndAlso Val(dr("PULSE")) > 0 AndAlso Val(dr("PULSE_PANIC_MIN")) > 0 AndAlso Val(dr("PULSE_PANIC_MAX")) > 0 Then
                                If Val(dr("PULSE")) < Val(dr("PULSE_PANIC_MIN")) Or Val(dr("PULSE")) > Val(dr("PULSE_PANIC_MAX")) Then
                                    ' For example, a pulse of 130 with limits 50 and 120 is shown
                                    ' in red as "130/min".
                                    strBuilder.AppendLine(If(Val(dr("PULSE")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b style='color:red;'> " & dr("PULSE") & "/min </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("PULSE")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b> " & dr("PULSE") & "/min </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("PULSE")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b> " & dr("PULSE") & "/min </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    ' Same section pattern: a fresh 50-cell limit, records with a positive
                    ' RESPIRATION value only, newest first.
                    cnt = 0
                    If dt.Select("RESPIRATION>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>Respiration</sub></td>")
                        For Each dr As DataRow In dt.[Select]("RESPIRATION>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            If Not IsDBNull(dr("RESPIRATION")) AndAlso Val(dr("RESPIRATION")) > 0 AndAlso Val(dr("RESP_PANIC_MIN")) > 0 AndAlso Val(dr("RESP_PANIC_MAX")) > 0 Then
                                ' The respiration limits come from columns named RESP_PANIC_MIN
                                ' and RESP_PANIC_MAX, not RESPIRATION_PANIC_*.
                                If Val(dr("RESPIRATION")) < Val(dr("RESP_PANIC_MIN")) Or Val(dr("RESPIRATION")) > Val(dr("RESP_PANIC_MAX")) Then
                                    strBuilder.AppendLine(If(Val(dr("RESPIRATION")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b style='color:red;'> " & dr("RESPIRATION") & "/min </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("RESPIRATION")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b> " & dr("RESPIRATION") & "/min </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("RESPIRATION")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("RESPIRATION") & "/min </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' Blood pressure rows are chosen by SBP alone, so a record with a diastolic
                    ' value but no positive SBP never appears in this section.
                    If dt.Select("SBP>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>SBP</sub></td>")
                        For Each dr As DataRow In dt.[Select]("SBP>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' A range check is attempted when either pressure has a positive value
                            ' and both of its own limits are positive; the two halves are joined
                            ' with Or, so a usable diastolic range is enough to enter this branch
                            ' even when the systolic limits are missing.
                            If (Not IsDBNull(dr("SBP")) AndAlso Val(dr("SBP")) > 0 AndAlso Val(dr("SBP_PANIC_MIN")) > 0 AndAlso Val(dr("SBP_PANIC_MAX")) > 0) Or (Not IsDBNull(dr("DBP")) AndAlso Val(dr("DBP")) > 0 AndAlso Val(dr("DBP_PANIC_MIN")) > 0 AndAlso Val(dr("DBP_PANIC_MAX")) > 0) Then
                                ' Red when either pressure is out of its own range: SBP 120 inside
                                ' 90 to 140 but DBP 100 outside 60 to 90 still colours the whole
                                ' reading red. The systolic half needs both systolic limits above
                                ' zero before it compares.
                                If (Val(dr("SBP_PANIC_MIN")) > 0 AndAlso Val(dr("SBP_PANIC_MAX")) > 0 AndAlso (Val(dr("SBP")) < Val(dr("SBP_PANIC_MIN")) Or Val(dr("SBP")) > Val(dr("SBP_PANIC_MAX")))) Or (Not IsDBNull(dr("DBP")) AndAlso Val(dr("DBP")) > 0 AndAlso Val(dr("DBP_PANIC_MIN")) > 0 AndAlso Val(dr("DBP_PANIC_MAX")) > 0 AndAlso (Val(dr("DBP")) < Val(dr("DBP_PANIC_MIN")) Or Val(dr("DBP")) > Val(dr("DBP_PANIC_MAX")))) Then
                                    ' Shown as "systolic/diastolic mm Hg", for example "120/100 mm
                                    ' Hg", taken straight from the two columns of the same record.
                                    strBuilder.AppendLine(If(Val(dr("SBP")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b style='color:red;'> " & dr("SBP") & "/" & dr("DBP") & " mm Hg </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("SBP")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("SBP") & "/" & dr("DBP") & " mm Hg </b></td>", ""))
                                End If
                            Else
                                ' Reached when neither pressure has a full positive range, so the
                                ' pair is printed plainly.
                                strBuilder.AppendLine(If(Val(dr("SBP")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("SBP") & "/" & dr("DBP") & " mm Hg </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' The label uses a subscript 2 for SpO2; the section follows the same filter,
                    ' order and 50-cell limit as the others.
                    If dt.Select("SPO2>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>SpO<sub>2</sub></td>")
                        For Each dr As DataRow In dt.[Select]("SPO2>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' SpO2 uses SPO2_PANIC_MIN and SPO2_PANIC_MAX. With limits 92 and 100,
                            ' a value of 90 is shown in red as "90 %".
                            If Not IsDBNull(dr("SPO2")) AndAlso Val(dr("SPO2")) > 0 AndAlso Val(dr("SPO2_PANIC_MIN")) > 0 AndAlso Val(dr("SPO2_PANIC_MAX")) > 0 Then
                                If Val(dr("SPO2")) < Val(dr("SPO2_PANIC_MIN")) Or Val(dr("SPO2")) > Val(dr("SPO2_PANIC_MAX")) Then
                                    strBuilder.AppendLine(If(Val(dr("SPO2")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />" & "<b style='color:red;'> " & dr("SPO2") & " % </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("SPO2")) <> 0, "<td> " & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br /> " & "<b> " & dr("SPO2") & " % </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("SPO2")) <> 0, "<td>" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br /> " & "<b> " & dr("SPO2") & " % </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' Weight readings are shown in kg, using the same pattern and their own
                    ' per-record panic limits.
                    If dt.Select("WEIGHT>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>Weight</sub></td>")
                        For Each dr As DataRow In dt.[Select]("WEIGHT>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' A weight is checked only when WEIGHT_PANIC_MIN and WEIGHT_PANIC_MAX
                            ' are both above zero; otherwise the plain cell below is written.
                            If Not IsDBNull(dr("WEIGHT")) AndAlso Val(dr("WEIGHT")) > 0 AndAlso Val(dr("WEIGHT_PANIC_MIN")) > 0 AndAlso Val(dr("WEIGHT_PANIC_MAX")) > 0 Then
                                If Val(dr("WEIGHT")) < Val(dr("WEIGHT_PANIC_MIN")) Or Val(dr("WEIGHT")) > Val(dr("WEIGHT_PANIC_MAX")) Then
                                    strBuilder.AppendLine(If(Val(dr("WEIGHT")) <> 0, "<td>" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b style='color:red;'> " & dr("WEIGHT") & " kg </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("WEIGHT")) <> 0, "<td> " & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("WEIGHT") & " kg </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("WEIGHT")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("WEIGHT") & " kg </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' Height is shown in cm, and its range check uses the HEIGHT_PANIC_MIN and
                    ' HEIGHT_PANIC_MAX columns in the same way.
                    If dt.Select("HEIGHT>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>Height</sub></td>")
                        For Each dr As DataRow In dt.[Select]("HEIGHT>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            If Not IsDBNull(dr("HEIGHT")) AndAlso Val(dr("HEIGHT")) > 0 AndAlso Val(dr("HEIGHT_PANIC_MIN")) > 0 AndAlso Val(dr("HEIGHT_PANIC_MAX")) > 0 Then
                                If Val(dr("HEIGHT")) < Val(dr("HEIGHT_PANIC_MIN")) Or Val(dr("HEIGHT")) > Val(dr("HEIGHT_PANIC_MAX")) Then
                                    strBuilder.AppendLine(If(Val(dr("HEIGHT")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b style='color:red;'> " & dr("HEIGHT") & " cm </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("HEIGHT")) <> 0, "<td> " & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b> " & dr("HEIGHT") & " cm </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("HEIGHT")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("HEIGHT") & " cm </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' BMI has no panic range, so every shown BMI reading is plain black text.
                    If dt.Select("BMI>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>BMI</sub></td>")
                        For Each dr As DataRow In dt.[Select]("BMI>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' Each BMI cell shows the stored value with a kg/m² unit; the value is
                            ' printed as stored and is not computed from weight and height here.
                            strBuilder.AppendLine(If(Val(dr("BMI")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("BMI") & " kg/m<sup>2</sup> </b></td>", ""))
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' BSA, like BMI, has no range check; it is filtered, ordered and capped
                    ' exactly as the other sections are.
                    If dt.Select("BSA>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>BSA</sub></td>")
                        For Each dr As DataRow In dt.[Select]("BSA>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' The stored BSA value is printed with an m² unit.
                            strBuilder.AppendLine(If(Val(dr("BSA")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b> " & dr("BSA") & " m<sup>2</sup> </b></td>", ""))
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' HR is a separate section from pulse, with its own column and its own
                    ' HR_PANIC_MIN and HR_PANIC_MAX limits, so both rows can appear for the same
                    ' records.
                    If dt.Select("HR>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>HR</sub></td>")
                        For Each dr As DataRow In dt.[Select]("HR>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' Same three-way choice as pulse: red when HR is out of its range,
                            ' plain when it is inside, and plain when no full positive range
                            ' exists.
                            If Not IsDBNull(dr("HR")) AndAlso Val(dr("HR")) > 0 AndAlso Val(dr("HR_PANIC_MIN")) > 0 AndAlso Val(dr("HR_PANIC_MAX")) > 0 Then
                                If Val(dr("HR")) < Val(dr("HR_PANIC_MIN")) Or Val(dr("HR")) > Val(dr("HR_PANIC_MAX")) Then
                                    strBuilder.AppendLine(If(Val(dr("HR")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b style='color:red;'> " & dr("HR") & "/min </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("HR")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("HR") & "/min </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("HR")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b> " & dr("HR") & "/min </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' Head circumference is read from the HEADC column, shown in cm, and checked
                    ' against HEADC_PANIC_MIN and HEADC_PANIC_MAX.
                    If dt.Select("HEADC>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>Head Circ.</sub></td>")
                        For Each dr As DataRow In dt.[Select]("HEADC>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            If Not IsDBNull(dr("HEADC")) AndAlso Val(dr("HEADC")) > 0 AndAlso Val(dr("HEADC_PANIC_MIN")) > 0 AndAlso Val(dr("HEADC_PANIC_MAX")) > 0 Then
                                If Val(dr("HEADC")) < Val(dr("HEADC_PANIC_MIN")) Or Val(dr("HEADC")) > Val(dr("HEADC_PANIC_MAX")) Then
                                    strBuilder.AppendLine(If(Val(dr("HEADC")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b style='color:red;'> " & dr("HEADC") & " cm </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("HEADC")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b> " & dr("HEADC") & " cm </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("HEADC")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("HEADC") & " cm </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' Birth weight is shown in kg, the same unit as weight, and is checked against
                    ' its own BIRTHWEIGHT_PANIC limits.
                    If dt.Select("BIRTHWEIGHT>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>Birth Weight</sub></td>")
                        For Each dr As DataRow In dt.[Select]("BIRTHWEIGHT>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' Same rule as the other ranged measures: a value, minimum and maximum
                            ' all above zero are needed before the out-of-range test runs.
                            If Not IsDBNull(dr("BIRTHWEIGHT")) AndAlso Val(dr("BIRTHWEIGHT")) > 0 AndAlso Val(dr("BIRTHWEIGHT_PANIC_MIN")) > 0 AndAlso Val(dr("BIRTHWEIGHT_PANIC_MAX")) > 0 Then
                                If Val(dr("BIRTHWEIGHT")) < Val(dr("BIRTHWEIGHT_PANIC_MIN")) Or Val(dr("BIRTHWEIGHT")) > Val(dr("BIRTHWEIGHT_PANIC_MAX")) Then
                                    strBuilder.AppendLine(If(Val(dr("BIRTHWEIGHT")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  " & "<b style='color:red;'> " & dr("BIRTHWEIGHT") & " kg </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("BIRTHWEIGHT")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("BIRTHWEIGHT") & " kg </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("BIRTHWEIGHT")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   " & "<b> " & dr("BIRTHWEIGHT") & " kg </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' CRT readings are shown in seconds and follow the same filter, order and
                    ' 50-cell limit.
                    If dt.Select("CRT>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>CRT</sub></td>")
                        For Each dr As DataRow In dt.[Select]("CRT>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            If Not IsDBNull(dr("CRT")) AndAlso Val(dr("CRT")) > 0 AndAlso Val(dr("CRT_PANIC_MIN")) > 0 AndAlso Val(dr("CRT_PANIC_MAX")) > 0 Then
                                If Val(dr("CRT")) < Val(dr("CRT_PANIC_MIN")) Or Val(dr("CRT")) > Val(dr("CRT_PANIC_MAX")) Then
                                    ' For example, with CRT limits 1 and 2, a reading of 3 is
                                    ' printed in red as "3 sec".
                                    strBuilder.AppendLine(If(Val(dr("CRT")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   <b style='color:red;'>" & dr("CRT") & " sec </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("CRT")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  <b>" & dr("CRT") & " sec </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("CRT")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  <b>" & dr("CRT") & " sec </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    cnt = 0
                    ' The blood glucose row reads the BGLEVEL column but takes its limits from
                    ' BLOODGLUCOSE_PANIC_MIN and BLOODGLUCOSE_PANIC_MAX.
                    If dt.Select("BGLEVEL>0", "ENT_DATE desc").Length > 0 Then
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td colspan='2' style='background-color: lightgrey;padding: 5px;color: black;text-align:left;'>BG Level</sub></td>")
                        For Each dr As DataRow In dt.[Select]("BGLEVEL>0", "ENT_DATE desc")
                            If cnt = 50 Then
                                cnt = 0
                                Exit For
                            End If
                            cnt = cnt + 1
                            ' Both glucose limits must be above zero for the range test; a record
                            ' with no limits always shows its value plainly in mg/dl.
                            If Not IsDBNull(dr("BGLEVEL")) AndAlso Val(dr("BGLEVEL")) > 0 AndAlso Val(dr("BLOODGLUCOSE_PANIC_MIN")) > 0 AndAlso Val(dr("BLOODGLUCOSE_PANIC_MAX")) > 0 Then
                                If Val(dr("BGLEVEL")) < Val(dr("BLOODGLUCOSE_PANIC_MIN")) Or Val(dr("BGLEVEL")) > Val(dr("BLOODGLUCOSE_PANIC_MAX")) Then
                                    ' Values are shown in mg/dl exactly as stored; no unit
                                    ' conversion is done.
                                    strBuilder.AppendLine(If(Val(dr("BGLEVEL")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  <b style='color:red;'>" & dr("BGLEVEL") & " mg/dl </b></td>", ""))
                                Else
                                    strBuilder.AppendLine(If(Val(dr("BGLEVEL")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />   <b>" & dr("BGLEVEL") & " mg/dl </b></td>", ""))
                                End If
                            Else
                                strBuilder.AppendLine(If(Val(dr("BGLEVEL")) <> 0, "<td >" & gfn.GetDateString(dr("ENT_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "<br />  <b>" & dr("BGLEVEL") & " mg/dl </b></td>", ""))
                            End If
                        Next
                        strBuilder.AppendLine("</tr>")
                    End If

                    ' Closes the table only inside the newest-record check, which matches the one
                    ' place where the table was opened.
                    strBuilder.AppendLine("</table>")
                End If
                ' Closes both the inner panel div and the outer divsumVital wrapper that were
                ' opened together when records were found.
                strBuilder.AppendLine("</div></div>")
            End If

            ' Returns the built fragment; when no records were found, nothing was appended, so
            ' this is an empty string.
            LoadVital = strBuilder.ToString()

        Catch ex As Exception
            ' A new GenFunction is created because the instance declared inside Try is not in
            ' scope in the Catch block.
            Dim gfn As New GenFunction
            ' The log entry records the method name from reflection, the exception message and the
            ' raw URL of the current request, together with the exception itself.
            gfn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Returning an empty string rather than rethrowing means the client gets the same
            ' result for a failure as for a patient with no records.
            LoadVital = ""
        End Try
    End Function

End Class
