Namespace Cylaza.Mediware.CAS.Domain
    Public Class PhysiotherapyBLL

        ''' <summary>
        ''' Returns the patient's physiotherapy results, newest result date first, with id ordering
        ''' results that share a date.
        ''' </summary>
        Public Function PhysiotherapyResultView(ByVal ptNo As String, ByVal strFrom As String, ByVal strTo As String, ByVal strSession As String, ByVal strAll As String) As DataTable
            Return Query("SELECT * FROM physiotherapy_results WHERE pt_no = @p0 ORDER BY phy_resultdate DESC, id", ptNo)
        End Function

    End Class
End Namespace
