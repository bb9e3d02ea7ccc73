Namespace Cylaza.Mediware.CAS.Domain

    Public Class DynBLL

    End Class

End Namespace
