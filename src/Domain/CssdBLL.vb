Namespace Cylaza.Mediware.CAS.Domain

    Public Class CssdBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Public Function GetRemarks() As DataTable
            Return _db.GetDataTable("SELECT CR_CODE AS REMARKS_KEY, CRC_DESC AS REMARKS FROM CSSDREMARKS ORDER BY CRC_DESC")
        End Function

    End Class

End Namespace
