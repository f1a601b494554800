Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' GetHospitalSettings fills every property from the first hospital_settings row.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property DefaultUnitOfTemp As String = ""
        Public Property ShowUserLog As Boolean
        Public Property WebImagePath As String = ""
    End Class
End Namespace
