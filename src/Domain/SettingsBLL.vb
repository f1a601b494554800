Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class SettingsBLL

        ''' <summary>
        ''' A code with no doctor row gives both properties empty; null columns also become empty
        ''' strings, since DBNull.ToString returns one.
        ''' </summary>
        Public Function GetDoctorSettings(ByVal doCode As String) As DoctorSettingsDto
            Dim dto As New DoctorSettingsDto
            Dim dt As DataTable = Query("SELECT dp_code, toothnoinvgst FROM doctors WHERE do_code = @p0", doCode)
            If dt.Rows.Count > 0 Then
                dto.DepartmentCode = dt.Rows(0)("dp_code").ToString()
                dto.ToothNoInvgst = dt.Rows(0)("toothnoinvgst").ToString()
            End If
            Return dto
        End Function

        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' Only the first hospital_settings row is read; an empty table makes Rows(0) throw,
            ' and a null showuserlog makes CBool throw.
            Dim dr As DataRow = Query("SELECT defaultunitoftemp, showuserlog, webimagepath FROM hospital_settings").Rows(0)
            Return New HospitalSettingsDto With {.DefaultUnitOfTemp = dr("defaultunitoftemp").ToString(), .ShowUserLog = CBool(dr("showuserlog")), .WebImagePath = dr("webimagepath").ToString()}
        End Function

    End Class
End Namespace
