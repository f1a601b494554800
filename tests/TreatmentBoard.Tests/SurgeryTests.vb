Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Surgery requests, operation notes with their images, physiotherapy notes.</summary>
Public Class SurgeryTests

    ''' <summary>
    ''' Inserts one request with a fixed Pending assessment status and 'urgent' remarks, and reads
    ''' reqno back through RETURNING. It then adds one item row per surgery name; the ParamArray
    ''' lets a caller build a multi-surgery request.
    ''' </summary>
    Private Shared Function Request(pt As String, doctor As String, time As String, status As String, ParamArray surgeries() As String) As Integer
        Dim reqNo = CInt(Seed("INSERT INTO surgery_requests (pt_no, doctorcode, surgerydate, requeststatus, assessmentstatus, remarks) VALUES (@p0, @p1, @p2::timestamp, @p3, 'Pending', 'urgent') RETURNING reqno", pt, doctor, time, status))
        For Each surgery In surgeries
            Seed("INSERT INTO surgery_request_items (reqno, surgeryname) VALUES (@p0, @p1)", reqNo, surgery)
        Next
        Return reqNo
    End Function

    ''' <summary>
    ''' The newer request is listed first as number 1. Only it has two items, so the M badge appears
    ''' once and its names are joined with ', ' in stored case, while the single-item request shows
    ''' its name in title case. An anticoagulant value of 'Y' renders Yes, and a stop-days value of
    ''' 5 renders '5 Days'.
    ''' </summary>
    <Fact>
    Public Sub LoadSurgeyRequestListsRequestsNewestFirstWithMultipleSurgeriesAndInstructions()
        Dim pt = NewPatient()
        Request(pt, "TD1", "2026-04-01 08:00", "Requested", "APPENDECTOMY")
        ' @p0 is the reqno that Request returns for the second request, so the instructions attach
        ' to that request alone.
        Seed("UPDATE surgery_requests SET preoperativeinstruct = 'fast 8 hours', prc_anticoagmedication = 'Y', prc_medicines = 'warfarin', prn_stopmedicinedays = '5' WHERE reqno = @p0",
             Request(pt, "TD2", "2026-05-01 09:00", "Booked", "KNEE REPLACEMENT", "ARTHROSCOPY"))
        Dim html = Panel("LoadSurgeyRequest", pt)
        Assert.Matches("(?s)<td class='TableData'>1</td>\s*<td class='TableData'>01/05/2026 09:00:00 AM</td>\s*<td class='TableData'> Dr\. Anna Lee</td>" &
                       "\s*<td class='TableData'><div title='Multiple Surgery'[^>]*>M</div>KNEE REPLACEMENT, ARTHROSCOPY</td>\s*<td class='TableData'>Booked</td>" &
                       ".*Pre Operative Instructions</label><br/>\s*fast 8 hours.*Anticoagulant use : </label>Yes.*warfarin.*Stop medicine before surgery 5 Days" &
                       ".*<td class='TableData'>2</td>\s*<td class='TableData'>01/04/2026 08:00:00 AM</td>.*<td class='TableData'>Appendectomy</td>\s*<td class='TableData'>Requested</td>\s*<td class='TableData'>urgent</td>", html)
        Assert.Equal(1, Regex.Matches(html, "Multiple Surgery").Count)
        Assert.DoesNotContain("Assessment Status", html)
    End Sub

    ''' <summary>
    ''' assessmentenabled 'Y' adds an Assessment Status column whose cell follows the request
    ''' status. Finally restores 'N' so the default test still sees no column.
    ''' </summary>
    <Fact>
    Public Sub LoadSurgeyRequestShowsTheAssessmentStatusWhenEnabled()
        Dim pt = NewPatient()
        Request(pt, "TD1", "2026-04-01 08:00", "Requested", "APPENDECTOMY")
        Seed("UPDATE hospital_settings SET assessmentenabled = 'Y'")
        Try
            Dim html = Panel("LoadSurgeyRequest", pt)
            Assert.Contains(">Assessment Status<", html)
            Assert.Matches("<td class='TableData'>Requested</td>\s*<td class='TableData'>Pending</td>", html)
        Finally
            Seed("UPDATE hospital_settings SET assessmentenabled = 'N'")
        End Try
    End Sub

    ''' <summary>
    ''' Creates an operation note with fixed procedure description text and returns otnote_code;
    ''' each speciality becomes its own row, shown later joined by ', '.
    ''' </summary>
    Private Shared Function Note(pt As String, opip As String, time As String, procedure As String, ParamArray specialities() As String) As Integer
        Dim code = CInt(Seed("INSERT INTO operation_notes (pt_no, opip, ot_date, oprprocedure, desc_proc) VALUES (@p0, @p1, @p2::timestamp, @p3, 'laparoscopic') RETURNING otnote_code", pt, opip, time, procedure))
        For Each speciality In specialities
            Seed("INSERT INTO operation_note_specialities (otnote_code, sp_name) VALUES (@p0, @p1)", code, speciality)
        Next
        Return code
    End Function

    ''' <summary>
    ''' Notes come newest first: the IP note's date carries the Admission badge and the OP note's
    ''' date cell closes with none. The procedure is HTML-encoded, and every note block repeats its
    ''' own Surgery Date header, hence two.
    ''' </summary>
    <Fact>
    Public Sub LoadOperationNotesShowsOneBlockPerNoteWithItsSpecialities()
        Dim pt = NewPatient()
        Note(pt, "OP", "2026-03-01 08:00", "Excision", "Dermatology")
        Note(pt, "IP", "2026-04-02 08:00", "Appendectomy & drain", "General Surgery", "Anaesthesia")
        Dim html = Panel("LoadOperationNotes", pt)
        Assert.Matches("(?s)> 02/04/2026 <span[^>]*title='Admission'>IP</span>.*General Surgery, Anaesthesia.*Appendectomy &amp; drain<div.*laparoscopic" &
                       ".*> 01/03/2026 \s*</td>.*Dermatology.*Excision<div", html)
        Assert.Equal(2, Regex.Matches(html, ">Surgery Date<").Count)
    End Sub

    <Fact>
    Public Sub LoadOperationNotesInlinesSavedImagesFromTheImageStore()
        Dim pt = NewPatient()
        Dim store = Path.Combine(Path.GetTempPath(), pt)
        Directory.CreateDirectory(Path.Combine(store, pt, "ot"))
        Dim png As Byte() = {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13}
        File.WriteAllBytes(Path.Combine(store, pt, "ot", "knee.png"), png)
        ' A patient number with a '/' in it; the same image row is seeded for it as for pt.
        Dim segments = pt & "/ot"
        For Each patient In {pt, segments}
            Seed("INSERT INTO operation_note_images (otnote_code, phy_desc, filename) VALUES (@p0, 'ot', 'knee.png')", Note(patient, "OP", "2026-03-01 08:00", "Arthroscopy"))
        Next
        Seed("UPDATE hospital_settings SET webimagepath = @p0", "file://" & store)
        Try
            Assert.Contains("<img src='data:image/png;base64, " & Convert.ToBase64String(png) & "' />", Panel("LoadOperationNotes", pt))
            Dim notSingleSegment = Panel("LoadOperationNotes", segments)
            Assert.Contains("Arthroscopy", notSingleSegment)
            Assert.DoesNotContain("<td class='TableData'><img", notSingleSegment)
        Finally
            Seed("UPDATE hospital_settings SET webimagepath = DEFAULT")
            Directory.Delete(store, True)
        End Try
    End Sub

    ''' <summary>
    ''' sessioncode values 2 and 1 are seeded, but the displayed numbers 1 and 2 follow the dates,
    ''' newest first. Within a date the later entry is listed first, result and advice are
    ''' HTML-encoded, and one clsPhysioNoteRow appears per date.
    ''' </summary>
    <Fact>
    Public Sub LoadPhysiotherapyNotesNumbersSessionsByDate()
        Dim pt = NewPatient()
        Seed("INSERT INTO physiotherapy_results (pt_no, phy_resultdate, sessioncode, pdc_desc, sresult, advice) VALUES (@p0, '2026-05-01 10:00', 2, 'TENS', 'better <ok>', 'walk & rest')," &
             " (@p0, '2026-05-01 15:00', 2, 'ULTRASOUND', NULL, NULL), (@p0, '2026-04-01 10:00', 1, 'EXERCISE', 'stiff', NULL)", pt)
        Dim html = Panel("LoadPhysiotherapyNotes", pt)
        Assert.Matches("(?s)<td>1</td>\s*<td colspan='4'> 01/05/2026</td>.*<td>ULTRASOUND</td>.*<td>TENS</td>\s*<td style='white-space:pre-wrap;'>better &lt;ok&gt;</td>\s*<td style='white-space:pre-wrap;'>walk &amp; rest</td>" &
                       ".*<td>2</td>\s*<td colspan='4'> 01/04/2026</td>.*<td>EXERCISE</td>\s*<td style='white-space:pre-wrap;'>stiff</td>", html)
        Assert.Equal(2, Regex.Matches(html, "clsPhysioNoteRow").Count)
    End Sub

End Class
