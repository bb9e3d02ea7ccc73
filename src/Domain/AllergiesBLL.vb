Namespace Cylaza.Mediware.CAS.Domain

    Public Class AllergiesBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' At most nCount allergies of the patient of the type AllergyType (D drug, X other, empty: the general note).
        ''' </summary>
        Public Function RetrieveAsDt(ByVal PtNo As String, ByVal nCount As Integer, ByVal AllergyType As String) As DataTable
            Return _db.GetDataTable("SELECT I.ITC_GENERICNAME AS GenericName, I.ITC_DESC AS MedicineItem, A.PAC_REMARKS AS REMARKS, A.AT_CODE AS ALLERGYTYPE, " &
                "T.ATC_DESC AS ALGYTYPE, A.PAC_OTHERALLERGY AS OtherAllergy FROM PATIENTALLERGY A LEFT JOIN ITEMMASTER I ON I.IT_CODE = A.IT_CODE " &
                "LEFT JOIN ALLERGYTYPE T ON T.AT_CODE = A.AT_CODE WHERE A.PT_NO = @ptno AND A.PAC_TYPE = @type ORDER BY A.PA_SLNO LIMIT @count",
                "ptno", PtNo, "type", AllergyType, "count", nCount)
        End Function

        ''' <summary>
        ''' The patient's drug allergies, by their drug database allergy code (DDA_CODE).
        ''' </summary>
        Public Function GetDrugAllergy(ByVal PtNo As String) As DataTable
            Return _db.GetDataTable("SELECT DDA_CODE, PDA_REMARKS FROM PATDRUGALLERGY WHERE PT_NO = @ptno ORDER BY DDA_CODE", "ptno", PtNo)
        End Function

    End Class

End Namespace
