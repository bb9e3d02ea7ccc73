Namespace Cylaza.Mediware.CAS.Core

    Public Class OpConsultDto
    End Class

End Namespace
