Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Visits, diagnoses, vitals, prescriptions, allergies, orders, visit period, order status.</summary>
Public Class VisitPanelsTests

    <Fact>
    Public Sub LoadVisitShowsVisitsAndAdmissionsNewestFirst()
        Dim pt = NewPatient()
        Visit(pt, "TD1", "2026-01-02 09:00")
        Visit(pt, "TD2", "2026-02-03 10:00", "IP")
        Dim html = Panel("LoadVisit", pt)
        ' (?s) lets .* cross line breaks, so the pattern checks order: the later IP admission
        ' comes first, with a day-first date and a 12-hour time, and the OP visit follows.
        Assert.Matches("(?s)^<div id='divVisits'.*title='Admission'>IP</span>.*<b>03/02/2026</b>.*10:00:00 AM.*Dr\.ANNA LEE.*Orthopaedics" &
                       ".*title='Visit' >OP</span>.*<b>02/01/2026</b>.*Dr\.JOHN SMITH.*General Medicine", html)
    End Sub

    ''' <summary>
    ''' Two visits by TD1 and one by TD2 give each filter below a different count.
    ''' </summary>
    <Fact>
    Public Sub LoadVisitKeepsRowCountDepartmentAndNewestVisit()
        Dim pt = NewPatient()
        Visit(pt, "TD1", "2026-01-02 09:00")
        Visit(pt, "TD2", "2026-02-03 10:00")
        Visit(pt, "TD1", "2026-03-04 11:00")
        ' RowCount caps the visit rows, which are counted by their data-opnkey attributes.
        Assert.Equal(2, Regex.Matches(Panel("LoadVisit", pt, "RowCount=2"), "data-opnkey").Count)
        ' The body's DoCode stays TD1, which has two visits, so the single TD2 row shows that
        ' Mydata filters on the signed-in doctor.
        Dim mine = Panel("LoadVisit", pt, "Mydata=Y", "Session=TD2")
        Assert.Equal(1, Regex.Matches(mine, "data-opnkey").Count)
        Assert.Contains("ANNA LEE", mine)
        ' DistinctData=Y in expand mode keeps only the newest of the three visits, and its History
        ' button has no ActiveButton class.
        Dim newest = Panel("LoadVisit", pt, "DistinctData=Y", "ExpandMode=Y")
        Assert.Equal(1, Regex.Matches(newest, "data-opnkey").Count)
        Assert.Contains("data-visitdate='04/03/2026'", newest)
        Assert.Contains("class='OptAllButton'> History", newest)
        ' DistinctData=F in expand mode lists every visit again and marks History active.
        Dim history = Panel("LoadVisit", pt, "DistinctData=F", "ExpandMode=Y")
        Assert.Equal(3, Regex.Matches(history, "data-opnkey").Count)
        Assert.Contains("class='OptAllButton ActiveButton'> History", history)
    End Sub

    <Fact>
    Public Sub LoadDiagnosisMarksPrimarySecondaryAndOtherByVisit()
        Dim pt = NewPatient()
        ' This visit has no diagnosis rows, only the free text in opc_diagn, which is expected
        ' under the Other Diagnosis heading.
        Visit(pt, "TD1", "2026-01-02 09:00", diagnosis:="viral fever")
        Dim visitKey = Visit(pt, "TD1", "2026-02-03 10:00")
        ' The two level-1 rows are expected under the single Primary heading, with icd_type 1
        ' (A01) ahead of C03. The level-2 row goes under Secondary.
        Seed("INSERT INTO diagnoses (opn_key, icd_code, icc_desc, icd_type, icd_level) VALUES (@p0, 'A01', 'Typhoid', 1, 1), (@p0, 'B02', 'Zoster', 0, 2), (@p0, 'C03', 'Cough', 0, 1)", visitKey)
        Dim html = Panel("LoadDiagnosis", pt)
        Assert.Matches("(?s)03/02/2026.*title='Primary Diagnosis'.*A01</b> - Typhoid.*C03</b> - Cough.*title='Secondary Diagnosis'.*B02</b> - Zoster" &
                       ".*02/01/2026.*title='Other Diagnosis'.*viral fever", html)
        ' The heading is written once for its group, not once for each row.
        Assert.Equal(1, Regex.Matches(html, "title='Primary Diagnosis'").Count)
    End Sub

    <Fact>
    Public Sub LoadVitalShowsOneRowPerSignWithOutOfRangeInRed()
        Dim pt = NewPatient()
        ' A single vitals row with three signs is expected to produce three sign rows, and only
        ' the pulse of 130 is coloured red.
        Seed("INSERT INTO vitals (pt_no, do_code, ent_date, temperature, pulse, spo2) VALUES (@p0, 'TD1', '2026-03-05 14:07:09', 98.6, 130, 97)", pt)
        Dim html = Panel("LoadVital", pt)
        Assert.Equal(3, Regex.Matches(html, "background-color: lightgrey").Count)
        ' The degree sign is drawn as a small raised O label, followed by the default unit F.
        Assert.Contains("05/03/2026 02:07:09 PM<br />  <b> 98.6<label style='font-size:8px;display:inline-block;vertical-align:top;'> O</label> F</b>", html)
        Assert.Contains("<b style='color:red;'> 130/min </b>", html)
        Assert.Contains("<b> 97 % </b>", html)
    End Sub

    <Fact>
    Public Sub LoadVitalTakesTheUnitAndPanicRangesFromSettingsAndKeepsTheDoctorsEntries()
        Dim pt = NewPatient()
        ' With Mydata=Y, this filter follows the DoCode sent in the body, since no one is signed
        ' in. Only TD2's pulse reading is expected to count.
        Seed("INSERT INTO vitals (pt_no, do_code, ent_date, pulse) VALUES (@p0, 'TD1', '2026-03-05 10:00', 71), (@p0, 'TD2', '2026-03-06 10:00', 72)", pt)
        Seed("INSERT INTO vitals (pt_no, do_code, ent_date, temperature) VALUES (@p0, 'TD1', '2026-03-07 10:00', 37)", pt)
        Seed("INSERT INTO vitals (pt_no, do_code, ent_date, sbp, dbp) VALUES (@p0, 'TD1', '2026-03-08 10:00', 120, 80)", pt)
        Assert.Contains("data-count='1'", Panel("LoadVital", pt, "Mydata=Y", "DoCode=TD2"))
        ' The settings row is shared, so this change affects any test that reads it. With both SBP
        ' panic bounds at zero, 120/80 is expected without red.
        Seed("UPDATE hospital_settings SET defaultunitoftemp = 'C', sbp_panic_min = 0, sbp_panic_max = 0")
        Try
            Dim html = Panel("LoadVital", pt)
            Assert.Contains("> O</label> C</b>", html)
            Assert.Contains("<b> 120/80 mm Hg </b>", html)
        Finally
            ' The defaults are put back even when an assertion fails, because later tests read the
            ' same row.
            Seed("UPDATE hospital_settings SET defaultunitoftemp = 'F', sbp_panic_min = 90, sbp_panic_max = 160")
        End Try
    End Sub

    <Fact>
    Public Sub LoadPrescriptionGroupsMedicinesAndAdviceByVisit()
        Dim pt = NewPatient()
        Dim older = Visit(pt, "TD1", "2026-01-02 09:00", advice:="drink water")
        Visit(pt, "TD2", "2026-02-03 10:00", advice:="rest")
        Seed("INSERT INTO prescriptions (opn_key, medicinename, externalmedicine, frequency, multifrequency, flagmultifreq, periodtypedesc, remarks, total_qty)" &
             " VALUES (@p0, 'PARACETAMOL TABS', 'Y', '1-0-1', '1-1-1', 'Y', '5 Days', 'after food', 10), (@p0, 'AMOXICILLIN CAPS', 'N', '0-0-1', '1-1-1', 'N', NULL, 'at night', 3)", older)
        ' With consulttime cleared, the older visit's header is expected to go straight from the
        ' visit date to the doctor, with no Consulted Time part.
        Seed("UPDATE visits SET consulttime = NULL WHERE opn_key = @p0", older)
        Dim html = Panel("LoadPrescription", pt)
        ' The newest visit comes first and names are shown in title case. externalmedicine 'Y'
        ' adds a red E, and flagmultifreq 'Y' shows multifrequency instead of frequency. A NULL
        ' period leaves an empty cell.
        Assert.Matches("(?s)Visit Date :- 03/02/2026 10:00:00 AM.*Consulted Time :- 10:30:00 AM.*Doctor :- ANNA LEE.*Other Advice.*rest" &
                       ".*Visit Date :- 02/01/2026 09:00:00 AM\s*&nbsp &nbsp Doctor :- JOHN SMITH" &
                       ".*>1<span style='color:red;text-align:right;font-weight:bold;'> E </span></td>\s*<td class='TableData'>Paracetamol Tabs</td>\s*<td class='TableData'>1-1-1</td>" &
                       ".*>2</td>\s*<td class='TableData'>Amoxicillin Caps</td>\s*<td class='TableData'>0-0-1</td>\s*<td class='TableData'></td>\s*<td class='TableData'>at night</td>.*Other Advice.*drink water", html)
    End Sub

    <Fact>
    Public Sub LoadPrescriptionKeepsCapitalsOnRequestAndCapsVisitGroups()
        Dim pt = NewPatient()
        Seed("INSERT INTO prescriptions (opn_key, medicinename) VALUES (@p0, 'PARACETAMOL TABS')", Visit(pt, "TD1", "2026-01-02 09:00"))
        Seed("INSERT INTO prescriptions (opn_key, medicinename) VALUES (@p0, 'IBUPROFEN TABS')", Visit(pt, "TD1", "2026-02-03 09:00"))
        ' presccapital is not one of Panel's default keys, so it is added to the body. Its value Y
        ' keeps the names in capitals.
        Assert.Contains(">PARACETAMOL TABS<", Panel("LoadPrescription", pt, "presccapital=Y"))
        ' RowCount=1 keeps a single visit group, and it is the newer one holding Ibuprofen.
        Dim capped = Panel("LoadPrescription", pt, "RowCount=1")
        Assert.Equal(1, Regex.Matches(capped, "Visit Date :-").Count)
        Assert.Contains("Ibuprofen Tabs", capped)
    End Sub

    <Fact>
    Public Sub LoadAllergiesNumbersDrugAndOtherAllergiesByType()
        Dim pt = NewPatient()
        ' The entered dates set the order, with the newer Penicillin numbered 1 ahead of Aspirin.
        Seed("INSERT INTO allergies (pt_no, category, genericname, entered) VALUES (@p0, 'D', 'PENICILLIN', '2026-01-02'), (@p0, 'D', 'ASPIRIN', '2026-01-01')", pt)
        Seed("INSERT INTO allergies (pt_no, category, allergytype, otherallergy) VALUES (@p0, 'X', 'F', 'PEANUTS'), (@p0, 'X', 'E', 'DUST')", pt)
        ' A row with an empty category and NKA is expected to appear as No Known Allergies.
        Seed("INSERT INTO allergies (pt_no, category, otherallergy) VALUES (@p0, '', 'NKA')", pt)
        Dim html = Panel("LoadAllergies", pt)
        ' Other allergies are grouped by type, with E under Environmental and F under Food, and
        ' each group is numbered from 1.
        Assert.Matches("(?s)Drug Allergies.*<article>1\. Penicillin</article>.*<article>2\. Aspirin</article>" &
                       ".*Environmental.*<article>1\. Dust</article>.*Food.*<article>1\. Peanuts</article>.*<article>No Known Allergies", html)
        ' RowCount=1 caps the drug list at its first, newest entry.
        Dim capped = Panel("LoadAllergies", pt, "RowCount=1")
        Assert.Contains("1. Penicillin", capped)
        Assert.DoesNotContain("Aspirin", capped)
    End Sub

    <Fact>
    Public Sub LoadOrdersGroupsInvestigationsByVisitWithFutureRequests()
        Dim pt = NewPatient()
        ' A futuredate is expected to show as a red Requested for note after the description.
        Seed("INSERT INTO investigations (opn_key, pdc_desc, futuredate) VALUES (@p0, 'BLOOD COUNT', '2026-12-20')", Visit(pt, "TD1", "2026-01-02 09:00"))
        Seed("INSERT INTO investigations (opn_key, pdc_desc, qty, remarks) VALUES (@p0, 'LIVER PANEL', 2, 'fasting')", Visit(pt, "TD2", "2026-02-03 10:00"))
        Dim html = Panel("LoadOrders", pt)
        Assert.Matches("(?s)Visit Date :-03/02/2026 10:00:00 AM.*Doctor :- Dr\.ANNA LEE.*Liver Panel</td>.*>2</td>.*fasting" &
                       ".*Visit Date :-02/01/2026 09:00:00 AM.*Doctor :- Dr\.JOHN SMITH.*Blood Count<span style='color:red;'> \(Requested for 20/12/2026\)", html)
    End Sub

    <Fact>
    Public Sub GetVisitPeriodGivesFirstAndLastVisitDates()
        Dim pt = NewPatient()
        ' The visits are seeded out of order, so the answer must come from the earliest and latest
        ' dates, not from insertion order.
        Visit(pt, "TD1", "2026-02-03 10:00")
        Visit(pt, "TD1", "2026-01-02 09:00")
        Assert.Equal("{""RowStatus"":""Y"",""DateFrom"":""02/01/2026"",""DateTo"":""03/02/2026""}", Panel("GetVisitPeriod", pt))
        ' A patient with no visits gets only RowStatus N, with no date keys.
        Assert.Equal("{""RowStatus"":""N""}", Panel("GetVisitPeriod", NewPatient()))
    End Sub

    <Fact>
    Public Sub LoadOrdersStatusShowsCompletedBilledAndPending()
        Dim pt = NewPatient()
        ' tsc_checked 'Y' is expected as Completed, 'N' with a bmc_slno as Billed, and NULL with
        ' no bmc_slno as Pending.
        Seed("INSERT INTO investigations (opn_key, pdc_desc, cpt, tooth, tsc_checked, bmc_slno) VALUES (@p0, 'X-RAY', '70000', '11', 'Y', NULL), (@p0, 'BLOOD COUNT', '85025', '12', 'N', 'B7'), (@p0, 'LIVER PANEL', '80076', '13', NULL, NULL)",
             Visit(pt, "TD1", "2026-01-02 09:00"))
        Dim html = Panel("LoadOrdersStatus", pt)
        Assert.Matches("(?s)Visit Date :-02/01/2026 09:00:00 AM.*X-RAY.*70000.*>Completed<.*BLOOD COUNT.*>Billed<.*LIVER PANEL.*>Pending<", html)
        Assert.DoesNotContain(">Tooth<", html)
        ' The seeded doctor TD2 has toothnoinvgst 'Y', which adds the Tooth column. TD1 has 'N',
        ' so it had no column.
        Dim withTooth = Panel("LoadOrdersStatus", pt, "DoCode=TD2")
        Assert.Contains(">Tooth<", withTooth)
        Assert.Contains("<td class='TableData'>12</td>", withTooth)
    End Sub

    <Theory>
    <InlineData("LoadVisit", Nothing)>
    <InlineData("LoadOrdersStatus", "x")>
    Public Sub PanelsAnswerEmptyWithoutANumericRowCount(method As String, rowCount As String)
        Dim pt = NewPatient()
        Seed("INSERT INTO investigations (opn_key, pdc_desc) VALUES (@p0, 'X-RAY')", Visit(pt, "TD1", "2026-01-02 09:00"))
        Assert.NotEqual("", Panel(method, pt))
        ' A RowCount that is missing or not a number is expected to make the panel answer an empty
        ' "d", even though it has rows.
        Assert.Equal("", Panel(method, pt, If(rowCount Is Nothing, "RowCount", "RowCount=" & rowCount)))
    End Sub

End Class
