Namespace Cylaza.Mediware.CAS.Domain
    Public Class ClinicalSummaryBLL

        ''' <summary>One row per operation note of the patient and speciality of the note.</summary>
        Public Function GetSurgeryDetails(ByVal strFrom As String, ByVal ptNo As String, ByVal strTo As String, ByVal strVisitNo As String, ByVal strType As String) As DataTable
            Return Query("SELECT n.*, s.sp_name FROM operation_notes n LEFT JOIN operation_note_specialities s ON s.otnote_code = n.otnote_code WHERE n.pt_no = @p0 ORDER BY n.otnote_code, s.id", ptNo)
        End Function

    End Class
End Namespace
