Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class OpConsultBLL

        ''' <summary>
        ''' HAVING count(*) &gt; 0 makes a patient with no visits return no rows instead of one row
        ''' of nulls.
        ''' </summary>
        Public Function GetTotVisitPeriod(ByVal ptNo As String) As DataTable
            Return Query("SELECT min(visittime) AS minvisitdate, max(visittime) AS maxvisitdate FROM visits WHERE pt_no = @p0 HAVING count(*) > 0", ptNo)
        End Function

        ''' <summary>
        ''' Returns the member name, for example Weeks for 2, or an empty string for any value
        ''' outside the enum.
        ''' </summary>
        Public Function GetPeriodType(ByVal periodType As EMRItemDto.PeriodTypes) As String
            Return If([Enum].IsDefined(GetType(EMRItemDto.PeriodTypes), periodType), periodType.ToString(), "")
        End Function

        Public Function GetClinicalProblemDetails(ByVal ptNo As String) As DataTable
            Return Query("SELECT cpc_clproblem FROM clinical_problems WHERE pt_no = @p0 ORDER BY entered DESC, id DESC", ptNo)
        End Function

    End Class
End Namespace
