Namespace Cylaza.Mediware.CAS.Domain

    Public Class CASettingsBLL

        ''' <summary>
        ''' The triage categories, or the one TrCode (empty: all), with the triage code each stands for.
        ''' </summary>
        Public Shared Function LoadTriageMaster(ByVal TrCode As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT TR_CODE AS TriageCode, TRC_NAME AS TriageName, TRC_DEFAULT AS TriageDefault FROM TRIAGEMASTER " &
                "WHERE @trcode = '' OR TR_CODE = @trcode ORDER BY TR_CODE", "trcode", TrCode)
        End Function

    End Class

End Namespace
