Imports Xunit

Public Class TreatmentBoardPageTests

    <Fact>
    Public Sub SignedOutVisitorIsSentToSignIn()
        ' NewClient turns off automatic redirects, so the 302 and its Location header reach the
        ' assertions instead of being followed.
        Using response = NewClient().GetAsync("/EMR/TreatmentBoard.aspx?pt_no=P1").Result
            Assert.Equal(302, CInt(response.StatusCode))
            ' The return URL carries the requested path and query, percent-encoded in lowercase
            ' hex.
            Assert.Equal("/Login.aspx?ReturnUrl=%2fEMR%2fTreatmentBoard.aspx%3fpt_no%3dP1", response.Headers.Location.OriginalString)
        End Using
    End Sub

    <Fact>
    Public Sub SignedInDoctorSeesMoreDetailsAndAllergyHistory()
        Dim pt = NewPatient()
        Seed("INSERT INTO allergies (pt_no, category, genericname, medicineitem, externalmedicine) VALUES (@p0, 'D', 'PENICILLIN', 'AMOXIL', 'Y')", pt)
        Seed("INSERT INTO allergies (pt_no, category, allergytype, otherallergy) VALUES (@p0, 'X', 'F', 'PEANUTS')", pt)
        Dim client = NewClient()
        ' The sign-in sets a session cookie in the client's cookie container, and the page request
        ' below carries it.
        client.GetAsync("/Login.aspx?DoCode=TD1").Result.Dispose()
        Dim html = client.GetStringAsync("/EMR/TreatmentBoard.aspx?MoreDetails=more1&pt_no=" & pt).Result
        Assert.Contains("id=""hdnMoreDetails"" type=""hidden"" value=""more1""", html)
        Assert.Contains("lblDrgGnm_0"">PENICILLIN<", html)
        Assert.Contains("lblDrgGItm_0"">AMOXIL<", html)
        ' The other allergy seeded with type code 'F' is expected to be shown under the word Food.
        Assert.Contains("lblOthrGType_0"">Food<", html)
        Assert.Contains("lblOthrAllergy_0"">PEANUTS<", html)
    End Sub

End Class
