Namespace Cylaza.Mediware.CAS.Domain

    Public Class DynBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Each dynamic form with the number of the patient's entries in it for OpIp (O or I).
        ''' </summary>
        Public Function GetDynFormCount(ByVal PtNo As String, ByVal OpIp As String) As DataTable
            Return _db.GetDataTable("SELECT C.CK_CODE, C.CKL_NAME, COUNT(E.CK_CODE) AS cnt FROM CHECKLIST C " &
                "LEFT JOIN DYNFORMENTRY E ON E.CK_CODE = C.CK_CODE AND E.PT_NO = @ptno AND E.DFC_OPIP = @opip GROUP BY C.CK_CODE, C.CKL_NAME ORDER BY C.CKL_NAME",
                "ptno", PtNo, "opip", OpIp)
        End Function

    End Class

End Namespace
