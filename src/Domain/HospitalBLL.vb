' Declares HospitalBLL in the domain namespace, a class with no members.
Namespace Cylaza.Mediware.CAS.Domain

    Public Class HospitalBLL

    End Class

End Namespace
