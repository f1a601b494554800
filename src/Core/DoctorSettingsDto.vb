Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Both properties stay empty when GetDoctorSettings finds no doctor row for the code.
    ''' </summary>
    Public Class DoctorSettingsDto
        Public Property DepartmentCode As String = ""
        Public Property ToothNoInvgst As String = ""
    End Class
End Namespace
