Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientBLL

        Private ReadOnly _db As New ClassDbFunctions()

    End Class

End Namespace
