Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports Npgsql
Imports Xunit

' Some tests change the hospital's settings row that others read: run the tests one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Seeds PostgreSQL and calls the running site (scripts/start.sh) the way the page's script does.
''' Each test seeds rows of its own new patient number.
''' </summary>
Public Module TestSite

    Private ReadOnly ConnectionString As String = "Host=127.0.0.1;Database=emr;Username=emr;Password=emr"

    Sub New()
        Seed("INSERT INTO doctors (do_code, doc_name, dp_code, speciality, toothnoinvgst) VALUES ('TD1', 'JOHN SMITH', 'GEN', 'General Medicine', 'N')," &
             " ('TD2', 'ANNA LEE', 'ORT', 'Orthopaedics', 'Y'), ('TD3', 'RAVI DAS', 'ENT', 'ENT', 'N') ON CONFLICT DO NOTHING")
    End Sub

    Public Function NewPatient() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    ''' <summary>Runs one statement with the values bound to @p0, @p1, ...; answers the first column of its first row.</summary>
    Public Function Seed(sql As String, ParamArray values() As Object) As Object
        Using con As New NpgsqlConnection(ConnectionString), cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            con.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Seeds a visit (consulted half an hour later) and answers its key.</summary>
    Public Function Visit(pt As String, doctor As String, time As String, Optional opip As String = "OP", Optional diagnosis As String = Nothing, Optional advice As String = Nothing) As Integer
        Return CInt(Seed("INSERT INTO visits (pt_no, visitno, do_code, opip, visittime, consulttime, opc_diagn, otheradv) VALUES (@p0, 'V1', @p1, @p2, @p3::timestamp, @p3::timestamp + interval '30 minutes', @p4, @p5) RETURNING opn_key",
                         pt, doctor, opip, time, If(diagnosis, CObj(DBNull.Value)), If(advice, CObj(DBNull.Value))))
    End Function

    Public Function NewClient() As HttpClient
        Return New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri("http://127.0.0.1:8080")}
    End Function

    ''' <summary>
    ''' Calls a page method with the common keys of the page's script and answers its "d". "Key=Value"
    ''' sets a key, "Key" alone leaves it out, and "Session=doctor" signs that doctor in first.
    ''' </summary>
    Public Function Panel(method As String, ptNo As String, ParamArray keys() As String) As String
        Dim paramData As New Dictionary(Of String, String) From {{"PtNo", ptNo}, {"VisitNo", ""}, {"DoCode", "TD1"}, {"MultiVitals", "N"}, {"Mydata", "N"}, {"ExpandMode", "N"}, {"RowCount", "0"}, {"DistinctData", "N"}}
        Dim client As HttpClient = NewClient()
        For Each key As String In keys
            Dim parts() As String = key.Split("="c, 2)
            If parts(0) = "Session" Then
                client.GetAsync("/Login.aspx?DoCode=" & parts(1)).Result.Dispose()
            ElseIf parts.Length = 1 Then
                paramData.Remove(key)
            Else
                paramData(parts(0)) = parts(1)
            End If
        Next
        Dim body As New StringContent(JsonSerializer.Serialize(New With {paramData}), Encoding.UTF8, "application/json")
        Using response As HttpResponseMessage = client.PostAsync("/EMR/TreatmentBoard.aspx/" & method, body).Result
            Dim d As JsonElement = JsonDocument.Parse(response.Content.ReadAsStringAsync().Result).RootElement.GetProperty("d")
            Return If(d.ValueKind = JsonValueKind.String, d.GetString(), d.GetRawText())
        End Using
    End Function

End Module
