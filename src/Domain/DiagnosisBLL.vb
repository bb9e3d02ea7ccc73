Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class DiagnosisBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Marks each diagnosis as the doctor's favourite, or removes the mark.
        ''' </summary>
        Public Function SaveFavourite(ByVal lstDiagnosis As List(Of DiagnosisDto)) As Boolean
            For Each dto As DiagnosisDto In lstDiagnosis
                If dto.Favourite Then
                    _db.ExecuteNonQuery("INSERT INTO ICDFAVOURITE (DO_CODE, ICD_CODE, ICD_VERSION) VALUES (@docode, @icdcode, @version) ON CONFLICT DO NOTHING",
                        "docode", dto.Do_Code, "icdcode", dto.ICD_Code, "version", dto.ICD_Version)
                Else
                    _db.ExecuteNonQuery("DELETE FROM ICDFAVOURITE WHERE DO_CODE = @docode AND ICD_CODE = @icdcode AND ICD_VERSION = @version",
                        "docode", dto.Do_Code, "icdcode", dto.ICD_Code, "version", dto.ICD_Version)
                End If
            Next
            Return True
        End Function


        ''' <summary>
        ''' The diagnoses of the patient's consultation OpnKey, by the doctor DoCode and of the level
        ''' IcdLevel (1 principal, 2 secondary) where given.
        ''' </summary>
        Public Function LoadDiagnosis(ByVal PtNo As String, ByVal OpnKey As Long, ByVal DoCode As String, ByVal IcdLevel As String) As DataTable
            Return _db.GetDataTable("SELECT ICD_CODE, ICD_VERSION, ICD_LEVEL, DO_CODE FROM PATDIAGNOSIS WHERE PT_NO = @ptno AND OPN_KEY = @opnkey " &
                "AND (@docode = '' OR DO_CODE = @docode) AND (@level = '' OR CAST(ICD_LEVEL AS varchar) = @level) ORDER BY ICD_LEVEL, ICD_CODE",
                "ptno", PtNo, "opnkey", OpnKey, "docode", DoCode, "level", IcdLevel)
        End Function

    End Class

End Namespace
