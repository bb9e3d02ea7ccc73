Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSMedicationErrorFormBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Medicines given to the patient (empty PtNo: all medicines) whose name holds sWord.
        ''' </summary>
        Public Function GetMedication(ByVal PtNo As String, ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT I.IT_CODE AS itcode, I.ITC_DESC AS medicine FROM ITEMMASTER I " &
                "WHERE I.ITC_DESC ILIKE '%' || @word || '%' " &
                "AND (@ptno = '' OR EXISTS (SELECT 1 FROM PATIENTMEDICATION M WHERE M.IT_CODE = I.IT_CODE AND M.PT_NO = @ptno)) ORDER BY I.ITC_DESC",
                "ptno", PtNo, "word", sWord)
        End Function

    End Class

End Namespace
