Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>A dialysis booking; a missing birth, entry or edit date holds DBNull.</summary>
    Public Class DialAppoinment
        Public Property DV_SLNO As Long
        Public Property PT_NO As String
        Public Property DBC_PTNAME As String
        Public Property DBC_PTSEX As String
        Public Property DBD_PTDOB As Object
        Public Property DBC_PTADD1 As String
        Public Property DBC_PTEMAIL As String
        Public Property DBC_PTMOBILE As String
        Public Property DBD_BOOKDATE As Date
        Public Property DBD_BOOKFRMTIME As Date
        Public Property DBD_BOOKTOTIME As Date
        Public Property DBC_CONFIRM As String
        Public Property DBC_MARK As String
        Public Property DBD_ENTDATE As IConvertible
        Public Property DBD_EDITDATE As IConvertible
    End Class

    ''' <summary>
    ''' DBNull and a date are both IConvertible, which has no ToString with a format and a culture; the dialysis card
    ''' formats a set entry or edit date that way, and this hands the call on to the date's own.
    ''' </summary>
    Public Module ConvertibleFormat
        <System.Runtime.CompilerServices.Extension>
        Public Function ToString(ByVal value As IConvertible, ByVal format As String, ByVal provider As IFormatProvider) As String
            Return CType(value, IFormattable).ToString(format, provider)
        End Function
    End Module

End Namespace
