Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Look-up lists of the delivery entry: each returns the rows whose description holds sWord.
    ''' </summary>
    Public Class DeliveryEntryBLL

        ''' <summary>
        ''' Each query through this field opens and closes its own database connection.
        ''' </summary>
        Private ReadOnly _db As New ClassDbFunctions()

        Public Function GetAnesthesiaType(ByVal sWord As String) As DataTable
            ' ILIKE makes the match case-insensitive. A word that is empty or Nothing (sent as an
            ' empty string) matches every row. The same rule holds for GetDeliveryType and
            ' GetUnits.
            Return _db.GetDataTable("SELECT AN_CODE, ANC_DESC FROM ANESTHESIATYPE WHERE ANC_DESC ILIKE '%' || @word || '%' ORDER BY ANC_DESC", "word", sWord)
        End Function

        Public Function GetDeliveryType(ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT DT_CODE, DTC_DESC FROM DELIVERYTYPE WHERE DTC_DESC ILIKE '%' || @word || '%' ORDER BY DTC_DESC", "word", sWord)
        End Function

        Public Function GetUnits(ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT UT_CODE, UTC_DESC FROM UNITS WHERE UTC_DESC ILIKE '%' || @word || '%' ORDER BY UTC_DESC", "word", sWord)
        End Function

    End Class

End Namespace
