Namespace Cylaza.Mediware.CAS.Core

    Public Class DoctorDto
        ''' <summary>
        ''' All three are strings and stay Nothing until assigned.
        ''' </summary>
        Public Property DoCode As String
        Public Property DocName As String
        Public Property Speciality As String
    End Class

End Namespace
