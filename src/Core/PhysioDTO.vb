Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>A physiotherapy booking; DOB holds DBNull when missing, EditDate stays unset.</summary>
    Public Class PhysioDTO
        Public Property PatientNo As String
        Public Property PatientName As String
        Public Property Gender As String
        ''' <summary>
        ''' The type is Object rather than Date so a missing value can be stored as it came from the
        ''' database; a reader must test for DBNull before converting it to Date.
        ''' </summary>
        Public Property DOB As Object
        Public Property Address1 As String
        Public Property Email As String
        Public Property Mobile As String
        Public Property DoCode As String
        Public Property BookDate As Date
        ''' <summary>
        ''' FromTime and ToTime are full Date values, and this class does not tie their date part to
        ''' BookDate.
        ''' </summary>
        Public Property FromTime As Date
        Public Property ToTime As Date
        Public Property PTC_CONFIRM As String
        Public Property PTC_MARK As String
        Public Property EntryDate As Date
        Public Property EditDate As Date
        Public Property UserCode As String
    End Class

End Namespace
