Namespace Cylaza.Mediware.CAS.Domain
    Public Class AllergiesBLL

        ''' <summary>
        ''' Returns up to rowCount rows of one category, newest entered first with id breaking ties;
        ''' algytype is null when no allergy_types row matches.
        ''' </summary>
        Public Function RetrieveAsDt(ByVal ptNo As String, ByVal rowCount As Integer, ByVal category As String) As DataTable
            Return Query("SELECT a.*, t.algytype FROM allergies a LEFT JOIN allergy_types t ON t.allergytype = a.allergytype" &
                         " WHERE a.pt_no = @p0 AND a.category = @p1 ORDER BY a.entered DESC, a.id DESC LIMIT @p2", ptNo, category, rowCount)
        End Function

    End Class
End Namespace
