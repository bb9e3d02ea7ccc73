Namespace Cylaza.Mediware.CAS.Domain

    Public Class TheaterBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Outlets of the type (U: laundry) of the hospital MhCode (empty: any).
        ''' </summary>
        Public Function Getoutlets(ByVal OutletType As String, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT OU_CODE, OUC_DESC FROM OUTLET WHERE OUC_TYPE = @type AND (@mhcode = '' OR MH_CODE = @mhcode) ORDER BY OUC_DESC",
                "type", OutletType, "mhcode", MhCode)
        End Function

    End Class

End Namespace
