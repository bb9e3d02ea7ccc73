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

    End Class

End Namespace
