Namespace Cylaza.Mediware.CAS.Domain
    Public Class EMRItemBLL

        ''' <summary>
        ''' The patient's entries of one COMPEXAMTYPE, or of every type when it is Nothing; rowCount
        ''' above 0 keeps the newest rowCount entries of each type.
        ''' </summary>
        Public Function LoadCompExam(ByVal opnKey As Double, ByVal compExamType As String, ByVal ptNo As String, ByVal strFrom As String, ByVal strTo As String, ByVal strAll As String, ByVal rowCount As Integer) As DataTable
            Return Query("SELECT * FROM (SELECT e.*, v.visittime AS vsd_date, d.dp_code, d.doc_name," &
                         " row_number() OVER (PARTITION BY e.compexamtype ORDER BY v.visittime DESC, e.opn_key DESC, e.orderslno) AS typerow" &
                         " FROM comp_exams e JOIN visits v ON v.opn_key = e.opn_key JOIN doctors d ON d.do_code = v.do_code" &
                         " WHERE v.pt_no = @p0 AND (@p1 = '' OR e.compexamtype::text = @p1)) t" &
                         " WHERE @p2 <= 0 OR typerow <= @p2 ORDER BY vsd_date DESC, opn_key DESC, orderslno", ptNo, If(compExamType, ""), rowCount)
        End Function

    End Class
End Namespace
