Namespace Cylaza.Mediware.CAS.Domain

    Public Class PostponeSurgeryScheduleBLL

    End Class

End Namespace
