Namespace Cylaza.Mediware.CAS.Domain

    Public Class CareDeskBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' At most nCount nursing procedures of type PdType (empty: any) matching sCondition, a
        ''' condition starting with AND.
        ''' </summary>
        Public Function LoadNurseProcedure(ByVal sCondition As String, ByVal PdType As String, ByVal nCount As Integer) As DataTable
            Return _db.GetDataTable("SELECT PD_CODE, PDC_DESC FROM PROCEDUREMASTER WHERE PDC_NURSEPROC = 'Y' AND (@pdtype = '' OR PD_TYPE = @pdtype) " &
                sCondition & " ORDER BY PDC_DESC LIMIT @count", "pdtype", PdType, "count", nCount)
        End Function

    End Class

End Namespace
