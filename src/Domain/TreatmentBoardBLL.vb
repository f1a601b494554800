Namespace Cylaza.Mediware.CAS.Domain
    Public Class TreatmentBoardBLL

        ' The visit columns of the prescription and investigation queries, newest visit first.
        Private Const VisitColumns As String = "SELECT v.opn_key::text AS vsc_slno, v.visittime AS vsd_date, v.visittime, v.consulttime, d.docsalutalias, d.doc_name, d.doc_name AS doctor, v.otheradv"
        Private Const InvestigationsOfVisits As String = " FROM investigations i JOIN visits v ON v.opn_key = i.opn_key JOIN doctors d ON d.do_code = v.do_code WHERE v.pt_no = @p0 AND (@p1 = '' OR v.do_code = @p1) ORDER BY v.visittime DESC, v.opn_key DESC, i.id"

        Public Function GetVisits(ByVal ptNo As String, ByVal deptCode As String, ByVal visitHistory As Boolean, ByVal rowCount As Integer) As DataTable
            ' The LIMIT picks the count: visitHistory True keeps only the newest visit, otherwise
            ' rowCount above 0 keeps that many, and with neither the CASE yields null, which
            ' PostgreSQL reads as no limit. For example False and 3 returns the three newest
            ' visits; an empty deptCode matches every department.
            Return Query("SELECT v.opip, v.do_code, v.visitno, v.opn_key AS opnkey, v.visittime::date AS visitdate, v.visittime, d.doc_name AS docname, d.speciality" &
                         " FROM visits v JOIN doctors d ON d.do_code = v.do_code WHERE v.pt_no = @p0 AND (@p1 = '' OR d.dp_code = @p1)" &
                         " ORDER BY v.visittime DESC, v.opn_key DESC LIMIT CASE WHEN @p2 THEN 1 WHEN @p3 > 0 THEN @p3 END", ptNo, deptCode, visitHistory, rowCount)
        End Function

        Public Function GetOpDiagnosis(ByVal ptNo As String, ByVal deptCode As String, ByVal visitHistory As Boolean, ByVal rowCount As Integer) As DataSet
            Dim ds As New DataSet
            ' dense_rank gives every row of one visit the same rank, so visitHistory True keeps
            ' all diagnoses of the newest qualifying visit. A visit qualifies with diagnosis rows
            ' or free-text opc_diagn, the latter alone giving one row with null icd columns;
            ' rowCount above 0 caps rows, not visits.
            ds.Tables.Add(Query("SELECT * FROM (SELECT v.opn_key, v.visittime AS vsd_date, g.icd_code, g.icc_desc, g.icd_type, g.icd_level, v.opc_diagn, g.id," &
                                " dense_rank() OVER (ORDER BY v.visittime DESC, v.opn_key DESC) AS visit_rank" &
                                " FROM visits v JOIN doctors d ON d.do_code = v.do_code LEFT JOIN diagnoses g ON g.opn_key = v.opn_key" &
                                " WHERE v.pt_no = @p0 AND (@p1 = '' OR d.dp_code = @p1) AND (g.id IS NOT NULL OR v.opc_diagn IS NOT NULL)) x" &
                                " WHERE NOT @p2 OR visit_rank = 1 ORDER BY visit_rank, icd_level, id LIMIT CASE WHEN @p3 > 0 THEN @p3 END", ptNo, deptCode, visitHistory, rowCount))
            Return ds
        End Function

        Public Function RetrieveVitals(ByVal ptNo As String, ByVal doCode As String, ByVal strFrom As String, ByVal strTo As String, ByVal strType As String) As DataTable
            ' The cross join copies every hospital_settings column onto each vitals row, so a
            ' second settings row would double every vital.
            Return Query("SELECT v.*, s.* FROM vitals v CROSS JOIN hospital_settings s WHERE v.pt_no = @p0 AND (@p1 = '' OR v.do_code = @p1)", ptNo, doCode)
        End Function

        Public Function GetPrescriptionDetails(ByVal ptNo As String, ByVal doCode As String, ByVal strVisitNo As String) As DataTable
            ' The left join with this filter keeps visits that have prescriptions or only other
            ' advice; an advice-only visit gives one row with null prescription columns.
            Return Query(VisitColumns & ", p.* FROM visits v JOIN doctors d ON d.do_code = v.do_code LEFT JOIN prescriptions p ON p.opn_key = v.opn_key" &
                         " WHERE v.pt_no = @p0 AND (@p1 = '' OR v.do_code = @p1) AND (p.id IS NOT NULL OR v.otheradv IS NOT NULL)" &
                         " ORDER BY v.visittime DESC, v.opn_key DESC, p.id", ptNo, doCode)
        End Function

        Public Function LoadInvestigations(ByVal ptNo As String, ByVal doCode As String, ByVal strVisitNo As String) As DataTable
            ' futurerequest is the text true or false, and future_date is the date as DD/MM/YYYY,
            ' null when futuredate is null.
            Return Query(VisitColumns & ", i.*, (i.futuredate IS NOT NULL)::text AS futurerequest, to_char(i.futuredate, 'DD/MM/YYYY') AS future_date" & InvestigationsOfVisits, ptNo, doCode)
        End Function

        Public Function GetInvestigationRequestsHistory(ByVal doCode As String, ByVal ptNo As String, ByVal strFrom As String, ByVal strTo As String) As DataTable
            Return Query(VisitColumns & ", i.*" & InvestigationsOfVisits, ptNo, doCode)
        End Function

    End Class
End Namespace
