Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>A dialysis booking; a missing birth date holds DBNull, missing entry and edit dates stay unset.</summary>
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
        Public Property DBD_ENTDATE As Date
        Public Property DBD_EDITDATE As Date
    End Class

End Namespace
