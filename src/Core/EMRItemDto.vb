Namespace Cylaza.Sysatro.CAS.Core

    Public Class EMRItemDto

        ''' <summary>
        ''' The unit of a complaint's period, stored as a number in the PERIODTYPE column.
        ''' </summary>
        Public Enum PeriodTypes
            Days = 1
            Weeks = 2
            Hours = 3
            Months = 4
            Years = 5
        End Enum

    End Class

End Namespace
