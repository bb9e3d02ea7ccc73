Namespace Cylaza.Mediware.CAS.Domain

    Public Class AllergiesBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The patient's drug allergies, by their drug database allergy code (DDA_CODE).
        ''' </summary>
        Public Function GetDrugAllergy(ByVal PtNo As String) As DataTable
            Return _db.GetDataTable("SELECT DDA_CODE, PDA_REMARKS FROM PATDRUGALLERGY WHERE PT_NO = @ptno ORDER BY DDA_CODE", "ptno", PtNo)
        End Function

    End Class

End Namespace
