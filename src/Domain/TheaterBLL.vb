Namespace Cylaza.Mediware.CAS.Domain
    Public Class TheaterBLL

        Public Function GetAssessmentEnabled() As String
            ' A null value gives an empty string; an empty hospital_settings table makes Rows(0)
            ' throw.
            Return Query("SELECT assessmentenabled FROM hospital_settings").Rows(0)(0).ToString()
        End Function

        ''' <summary>The patient's surgery requests: the first surgery's name, the number of surgeries (cnt) and of theatre bookings (bookcnt).</summary>
        Public Function GetMasterData(ByVal reqNo As String, ByVal ptNo As String, ByVal strFrom As String, ByVal strTo As String, ByVal strStatus As String) As DataTable
            ' The lateral subquery aggregates without GROUP BY, so a request with no items still
            ' yields one row with cnt 0 and a null first code and name, and the request is kept.
            Return Query("SELECT r.*, d.doc_name AS doctorname, i.surgerycode, i.surgeryname, i.cnt," &
                         " (SELECT count(*) FROM theatre_bookings b WHERE b.reqno = r.reqno) AS bookcnt FROM surgery_requests r LEFT JOIN doctors d ON d.do_code = r.doctorcode" &
                         " CROSS JOIN LATERAL (SELECT (array_agg(surgerycode ORDER BY id))[1] AS surgerycode, (array_agg(surgeryname ORDER BY id))[1] AS surgeryname, count(*) AS cnt" &
                         " FROM surgery_request_items WHERE reqno = r.reqno) i WHERE r.pt_no = @p0", ptNo)
        End Function

        Public Function GetMultipleSurNameRequest(ByVal reqNo As Integer) As String
            ' string_agg joins the names with a comma and space in id order; with no items it
            ' gives null, which ToString turns into an empty string.
            Return Query("SELECT string_agg(surgeryname, ', ' ORDER BY id) FROM surgery_request_items WHERE reqno = @p0", reqNo).Rows(0)(0).ToString()
        End Function

    End Class
End Namespace
