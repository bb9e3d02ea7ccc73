Namespace Cylaza.Mediware.CAS.Domain

    Public Class UserProfileBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>Users (table alias A) matching sCondition; an empty condition gives all.</summary>
        Public Function GetDatatable(ByVal sCondition As String) As DataTable
            Return _db.GetDataTable("SELECT A.US_CODE AS UserCode, A.USC_NAME AS UserName FROM USERS A" & If(sCondition = "", "", " WHERE " & sCondition) & " ORDER BY A.USC_NAME")
        End Function

    End Class

End Namespace
