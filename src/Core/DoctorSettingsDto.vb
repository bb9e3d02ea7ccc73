Namespace Cylaza.Mediware.CAS.Core

    Public Class DoctorSettingsDto
        ''' <summary>
        ''' EnableTextSelection is a Boolean and defaults to False.
        ''' </summary>
        Public Property EnableTextSelection As Boolean
        ''' <summary>
        ''' Every other setting here is a string that starts as "N", so a setting that is never
        ''' assigned reads as "N" rather than Nothing.
        ''' </summary>
        Public Property ConsultType As String = "N"
        Public Property DispToken As String = "N"
        Public Property ExternalReferrence As String = "N"
        Public Property OrderByToken As String = "N"
        Public Property ShowAppointmentTimeinPatList As String = "N"
        Public Property TokenDispTV As String = "N"
        Public Property WithPtName As String = "N"
        Public Property WithPtno As String = "N"
        Public Property chkBeingSeenOpt As String = "N"
    End Class

End Namespace
