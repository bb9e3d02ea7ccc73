Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class DialysisBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>The dialysis booking Bkslno; an unknown one gives an empty DTO.</summary>
        Public Function GetAppoinmentDTO(ByVal Bkslno As Long) As DialAppoinment
            ' The DTO is created before the query, so an unknown Bkslno returns it with every
            ' field left at its initial value.
            Dim dto As New DialAppoinment()
            ' SELECT * is read by column name below. A column missing from DIALBOOKING makes the
            ' row indexer throw.
            Dim dt As DataTable = _db.GetDataTable("SELECT * FROM DIALBOOKING WHERE DBN_SLNO = @slno", "slno", Bkslno)
            If dt.Rows.Count > 0 Then
                Dim r As DataRow = dt.Rows(0)
                ' Non-text columns such as this one, the dates and the flags are assigned as raw
                ' objects. Text columns go through Convert.ToString, which turns DBNull into an
                ' empty string.
                dto.DV_SLNO = r("DV_SLNO")
                dto.PT_NO = r("PT_NO")
                dto.DBC_PTNAME = Convert.ToString(r("DBC_PTNAME"))
                dto.DBC_PTSEX = Convert.ToString(r("DBC_PTSEX"))
                dto.DBD_PTDOB = r("DBD_PTDOB")
                dto.DBC_PTADD1 = Convert.ToString(r("DBC_PTADD1"))
                dto.DBC_PTEMAIL = Convert.ToString(r("DBC_PTEMAIL"))
                dto.DBC_PTMOBILE = Convert.ToString(r("DBC_PTMOBILE"))
                dto.DBD_BOOKDATE = r("DBD_BOOKDATE")
                dto.DBD_BOOKFRMTIME = r("DBD_BOOKFRMTIME")
                dto.DBD_BOOKTOTIME = r("DBD_BOOKTOTIME")
                dto.DBC_CONFIRM = r("DBC_CONFIRM")
                dto.DBC_MARK = r("DBC_MARK")
                dto.DBD_ENTDATE = r("DBD_ENTDATE")
                ' Only the first row is read, which relies on DBN_SLNO matching at most one
                ' booking.
                dto.DBD_EDITDATE = r("DBD_EDITDATE")
            End If
            Return dto
        End Function

        ''' <summary>The visits of the dialysis DvSlno, of the patient PtNo (empty: any), the first first.</summary>
        Public Function GetDialysisVisits(ByVal DvSlno As Long, ByVal PtNo As String) As DataTable
            ' An empty or Nothing PtNo (both sent as an empty string) returns the visits of every
            ' patient under DvSlno, ordered by DVD_DATE.
            Return _db.GetDataTable("SELECT DV_SLNO, PT_NO, DO_CODE, DVD_DATE FROM DIALYSISVISIT WHERE DV_SLNO = @dvslno AND (@ptno = '' OR PT_NO = @ptno) ORDER BY DVD_DATE",
                "dvslno", DvSlno, "ptno", PtNo)
        End Function

    End Class

End Namespace
