Namespace Cylaza.Mediware.CAS.Core
    Public Class EMRItemDto
        ''' <summary>
        ''' GetPeriodType returns these member names, or empty text for any other value.
        ''' </summary>
        Public Enum PeriodTypes
            Days = 1
            Weeks = 2
            Months = 3
            Years = 4
        End Enum
    End Class
End Namespace
