Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Complaints, history, review of systems, examinations, past and social history, reports, other examinations, clinical problem.</summary>
Public Class ClinicalNotesTests

    ''' <summary>
    ''' Shared INSERT prefix for comp_exams; the second value column is the entry type, which picks
    ''' the panel. Per these tests, types 1 and 10 feed complaints, 2 history of complaints, 3 past
    ''' medical, 4 past surgical, 5 review of systems, 6 physical exam, 7 social history and 8
    ''' reports. Period type 1 reads Days, 2 Weeks and 4 Years.
    ''' </summary>
    Private Const Entries As String = "INSERT INTO comp_exams (opn_key, compexamtype, edc_repkey, orderslno, description, remarks, period, periodtype, useyes) VALUES "

    ''' <summary>
    ''' Two visits with entries: the newer visit comes first, and a non-zero period is appended in
    ''' brackets with its unit. Non-empty remarks follow after a colon, and the zero-period type-10
    ''' entry with empty remarks shows just its name under a blank label cell.
    ''' </summary>
    <Fact>
    Public Sub LoadComplaintsDatesEachVisitOnceWithPeriodAndRemarks()
        Dim pt = NewPatient()
        Seed(Entries & "(@p0, 1, NULL, 1, 'FEVER', 'high grade', 3, 1, '0'), (@p0, 10, NULL, 2, 'COUGH', '', 0, 0, '0')", Visit(pt, "TD1", "2026-01-02 09:00"))
        Seed(Entries & "(@p0, 1, NULL, 1, 'KNEE PAIN', NULL, 2, 2, '0')", Visit(pt, "TD2", "2026-02-03 10:00"))
        Dim html = Panel("LoadComplaints", pt)
        Assert.Matches("(?s)^<div id='divComplaint'.*>03/02/2026</b>.*<b>KNEE PAIN \(2 Weeks\)</b>\s*</div>.*>02/01/2026</b>.*<b>FEVER \(3 Days\)</b>\s* : high grade</div>" &
                       ".*<td  style='width:15%;font-weight:bold;'></td>\s*<td style='width:85%;'>\s*<div class='divArticle'><b>COUGH </b>", html)
        ' Two date cells for three entries shows each visit's date is written once, not once per
        ' entry.
        Assert.Equal(2, Regex.Matches(html, "class='subColortd'").Count)
    End Sub

    ''' <summary>
    ''' With Mydata=Y the session doctor's department decides which visits remain; TD3 matches no
    ''' visit and gets an empty string, not an empty panel.
    ''' </summary>
    <Fact>
    Public Sub LoadComplaintsKeepsTheSignedInDoctorsDepartment()
        Dim pt = NewPatient()
        Seed(Entries & "(@p0, 1, NULL, 1, 'FEVER', NULL, 0, 0, '0')", Visit(pt, "TD1", "2026-01-02 09:00"))
        Seed(Entries & "(@p0, 1, NULL, 1, 'KNEE PAIN', NULL, 0, 0, '0')", Visit(pt, "TD2", "2026-02-03 10:00"))
        Dim mine = Panel("LoadComplaints", pt, "Mydata=Y", "Session=TD2")
        Assert.Contains("KNEE PAIN", mine)
        Assert.DoesNotContain("FEVER", mine)
        Assert.Equal("", Panel("LoadComplaints", pt, "Mydata=Y", "Session=TD3"))
    End Sub

    <Fact>
    Public Sub EachExaminationPanelHoldsOnlyItsOwnType()
        Dim pt = NewPatient()
        Seed(Entries & "(@p0, 2, NULL, 1, 'HISTORY TWO', 'since May', 0, 0, '0'), (@p0, 5, NULL, 1, 'REVIEW FIVE', NULL, 0, 0, '0')," &
             " (@p0, 6, NULL, 1, 'EXAM SIX', NULL, 0, 0, '0'), (@p0, 8, NULL, 1, 'REPORT EIGHT', 'Hb < 10 g/dl', 0, 0, '0')", Visit(pt, "TD1", "2026-01-02 09:00"))
        ' Each triple is the web method, its expected root div id and the only description that
        ' panel may show.
        Dim panels = {({"HistoryofComplaints", "divComplaintHist", "HISTORY TWO"}), ({"ReviewofSymptoms", "divReview", "REVIEW FIVE"}),
                      ({"PhysicalExam", "divPhysicalExam", "EXAM SIX"}), ({"ReportsAndnotes", "divReports", "REPORT EIGHT"})}
        For Each expected In panels
            Dim html = Panel(expected(0), pt)
            Assert.StartsWith("<div id='" & expected(1) & "'", html)
            For Each other In panels
                ' Is compares array references, so exactly one triple is the panel under test and
                ' every other triple's text must be absent.
                If other Is expected Then Assert.Contains(other(2), html) Else Assert.DoesNotContain(other(2), html)
            Next
        Next
        ' Remarks are HTML-encoded, so the stored less-than sign comes back as an entity.
        Assert.Contains("<div class='divArticle'>Hb &lt; 10 g/dl</div>", Panel("ReportsAndnotes", pt))
    End Sub

    ''' <summary>
    ''' Eight entries share one visit. FEVER and RASH still appear under RowCount=3, and the review
    ''' panel under RowCount=2 keeps its second entry but drops the third, so the limit counts
    ''' entries within one type, not across the visit.
    ''' </summary>
    <Fact>
    Public Sub RowCountCapsEachTypeOnItsOwn()
        Dim pt = NewPatient()
        Seed(Entries & "(@p0, 5, NULL, 1, 'REVIEW ONE', NULL, 0, 0, '0'), (@p0, 5, NULL, 2, 'REVIEW TWO', NULL, 0, 0, '0'), (@p0, 5, NULL, 3, 'REVIEW THREE', NULL, 0, 0, '0')," &
             " (@p0, 6, NULL, 1, 'EXAM ONE', NULL, 0, 0, '0'), (@p0, 6, NULL, 2, 'EXAM TWO', NULL, 0, 0, '0'), (@p0, 8, NULL, 3, 'REPORT', NULL, 0, 0, '0')," &
             " (@p0, 1, NULL, 4, 'FEVER', NULL, 0, 0, '0'), (@p0, 9, 'Skin exam', 5, 'RASH', 'dry', 0, 0, '0')", Visit(pt, "TD1", "2026-01-02 09:00"))
        Assert.Contains("FEVER", Panel("LoadComplaints", pt, "RowCount=3"))
        Assert.Contains("RASH", Panel("LoadOtherExam", pt, "RowCount=3", "edntype=9"))
        Dim review = Panel("ReviewofSymptoms", pt, "RowCount=2")
        Assert.Contains("REVIEW TWO", review)
        Assert.DoesNotContain("REVIEW THREE", review)
    End Sub

    ''' <summary>
    ''' The entered-by line appears only while hospital_settings.showuserlog is true, and the stored
    ''' upper-case user name is rendered in title case. Finally resets the flag so later tests see
    ''' it off.
    ''' </summary>
    <Fact>
    Public Sub ExaminationPanelsShowTheUserLogOnlyWhenTheHospitalSetsIt()
        Dim pt = NewPatient()
        Seed("INSERT INTO comp_exams (opn_key, compexamtype, description, username) VALUES (@p0, 5, 'REVIEW', 'MARY JONES'), (@p0, 6, 'EXAM', 'MARY JONES')", Visit(pt, "TD1", "2026-01-02 09:00"))
        For Each method In {"ReviewofSymptoms", "PhysicalExam"}
            Assert.DoesNotContain("Entered by", Panel(method, pt))
        Next
        Seed("UPDATE hospital_settings SET showuserlog = true")
        Try
            For Each method In {"ReviewofSymptoms", "PhysicalExam"}
                ' Anchored with $ so the patient line and the entered-by line must be the last
                ' content before the panel closes.
                Assert.Matches("(?s) For John Smith\s*<br />\s* Entered by :Mary Jones\s*</div>\s*</div>\s*$", Panel(method, pt))
            Next
        Finally
            Seed("UPDATE hospital_settings SET showuserlog = false")
        End Try
    End Sub

    ''' <summary>
    ''' A period of 0 adds nothing after the name, as with DIABETES, while 5 with period type 4
    ''' reads (5 Years). The type-4 entry stays out of the medical panel and shows in the surgical
    ''' one.
    ''' </summary>
    <Fact>
    Public Sub PastHistoryShowsThePeriodOnlyAboveZero()
        Dim pt = NewPatient()
        Seed(Entries & "(@p0, 3, NULL, 1, 'ASTHMA', 'on inhaler', 5, 4, '0'), (@p0, 3, NULL, 2, 'DIABETES', NULL, 0, 0, '0'), (@p0, 4, NULL, 1, 'APPENDECTOMY', 'done', 0, 0, '0')",
             Visit(pt, "TD1", "2026-01-02 09:00"))
        Dim medical = Panel("PastMedicalHistory", pt)
        Assert.Matches("(?s)^<div id='divPastMedical'.*ASTHMA \(5 Years\)</span>\s*<div class='divArticle'>on inhaler</div>.*DIABETES </span>", medical)
        Assert.DoesNotContain("APPENDECTOMY", medical)
        Assert.Matches("(?s)^<div id='divSurgicalHist'.*APPENDECTOMY </span>\s*<div class='divArticle'>done</div>", Panel("PasSurgicalHistory", pt))
    End Sub

    ''' <summary>
    ''' useyes '1' renders Yes and '0' renders No after the name and a colon, followed by the period
    ''' when it is above zero.
    ''' </summary>
    <Fact>
    Public Sub SocialHistoryAnswersYesOrNo()
        Dim pt = NewPatient()
        Seed(Entries & "(@p0, 7, NULL, 1, 'SMOKING', NULL, 10, 4, '1'), (@p0, 7, NULL, 2, 'ALCOHOL', NULL, 0, 0, '0')", Visit(pt, "TD1", "2026-01-02 09:00"))
        Dim html = Panel("SocialHistory", pt)
        Assert.Matches("(?s)^<div id='divSocialHist'.*SMOKING : Yes \(10 Years\)</span>.*ALCOHOL : No </span>", html)
    End Sub

    ''' <summary>
    ''' edntype=11 excludes the type-12 entry. Type 11 splits into one panel per heading, with
    ''' headings upper-cased and Ear before Eye. COLOUR, which has neither remarks nor period, is
    ''' left out, while encoded remarks follow VISION.
    ''' </summary>
    <Fact>
    Public Sub LoadOtherExamGivesOnePanelPerHeadingAndLeavesOutEmptyEntries()
        Dim pt = NewPatient()
        Seed(Entries & "(@p0, 11, 'Eye exam', 1, 'VISION', '6/6 & clear', 0, 0, '0'), (@p0, 11, 'Eye exam', 2, 'COLOUR', NULL, 0, 0, '0')," &
             " (@p0, 11, 'Ear exam', 3, 'HEARING', NULL, 2, 1, '0'), (@p0, 12, 'Eye exam', 4, 'PRESSURE', 'high', 0, 0, '0')", Visit(pt, "TD1", "2026-01-02 09:00"))
        Dim html = Panel("LoadOtherExam", pt, "edntype=11")
        Assert.Equal(2, Regex.Matches(html, "<div id='divOtherExam'[^>]*data-edntype='11'").Count)
        Assert.Matches("(?s)<h4>EAR EXAM<.*>02/01/2026</b>.*<b>HEARING \(2 Days\)</b>.*<h4>EYE EXAM<.*>02/01/2026</b>.*<b>VISION </b>\s* : 6/6 &amp; clear</div>", html)
        Assert.DoesNotContain("COLOUR", html)
        Assert.DoesNotContain("PRESSURE", html)
    End Sub

    ''' <summary>
    ''' The E'' literal is PostgreSQL escape syntax, so \n stores a real newline. Only the latest
    ''' row by entered is shown, encoded, with the newline turned into &lt;br /&gt;.
    ''' </summary>
    <Fact>
    Public Sub ClinicalProblemsShowsTheNewestTextEncoded()
        Dim pt = NewPatient()
        Seed("INSERT INTO clinical_problems (pt_no, cpc_clproblem, entered) VALUES (@p0, 'OLD PROBLEM', '2026-01-01'), (@p0, E'pain <severe>\nsince monday', '2026-02-01')", pt)
        Dim html = Panel("ClinicalProblems", pt)
        Assert.Contains("<div class='divArticle'>pain &lt;severe&gt;<br />since monday</div>", html)
        Assert.DoesNotContain("OLD PROBLEM", html)
    End Sub

End Class
