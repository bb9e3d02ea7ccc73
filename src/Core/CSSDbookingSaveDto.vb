Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>A CSSD equipment booking.</summary>
    Public Class CSSDbookingSaveDto
        Public Property Slno As Long
        Public Property Equipment As String
        ''' <summary>
        ''' startTime and endTime are value-type Dates, so unset they hold Date.MinValue rather than
        ''' Nothing.
        ''' </summary>
        Public Property startTime As Date
        Public Property endTime As Date
        Public Property Remarks As String
    End Class

End Namespace
