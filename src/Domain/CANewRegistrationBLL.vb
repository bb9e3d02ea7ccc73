Namespace Cylaza.Mediware.CAS.Domain

    Public Class CANewRegistrationBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Doctors whose name holds sWord, working in the module ModuleCode (e.g. CD, the care desk; empty: any).
        ''' </summary>
        Public Function GetDoctors(ByVal sWord As String, ByVal ModuleCode As String) As DataTable
            Return _db.GetDataTable("SELECT DO_CODE, DOC_NAME FROM DOCTOR WHERE DOC_NAME ILIKE '%' || @word || '%' " &
                "AND (@module = '' OR ',' || DOC_MODULES || ',' LIKE '%,' || @module || ',%') ORDER BY DOC_NAME", "word", sWord, "module", ModuleCode)
        End Function

    End Class

End Namespace
