Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhysiotherapyScheduleBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Public Function Loadsessionlist(ByVal sWord As String) As DataTable
            ' An empty sWord makes the pattern '%%', which lists every session with a non-null
            ' description, in serial number order.
            Return _db.GetDataTable("SELECT PSN_SLNO, PSC_DESC FROM PHYSIOSESSION WHERE PSC_DESC ILIKE '%' || @word || '%' ORDER BY PSN_SLNO", "word", sWord)
        End Function

    End Class

End Namespace
