Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class NurseStationBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Nursing stations of the outlet whose name holds sWord; with rtCode, only those having a room of that type.
        ''' </summary>
        Public Function GetNurseStations(ByVal ou_code As String, ByVal sWord As String, ByVal rtCode As String) As DataTable
            Return _db.GetDataTable("SELECT N.NS_CODE, N.NSC_DESC FROM NURSESTATION N " &
                "WHERE N.OU_CODE = @oucode AND N.NSC_DESC ILIKE '%' || @word || '%' " &
                "AND (@rtcode = '' OR EXISTS (SELECT 1 FROM ROOM R WHERE R.NS_CODE = N.NS_CODE AND R.RT_CODE = @rtcode)) ORDER BY N.NSC_DESC",
                "oucode", ou_code, "word", sWord, "rtcode", rtCode)
        End Function

        ''' <summary>
        ''' The nursing parameters of the outlet; an outlet without a row gets the defaults.
        ''' </summary>
        Public Function GetNurseParam(ByVal OuCode As String) As NurseStationDto
            Dim dto As New NurseStationDto()
            Dim dt As DataTable = _db.GetDataTable("SELECT NPC_VERBALORDEREYEWITNESS FROM NURSEPARAM WHERE OU_CODE = @oucode", "oucode", OuCode)
            If dt.Rows.Count > 0 Then dto.VERBALORDEREYEWITNESS = (dt.Rows(0)("NPC_VERBALORDEREYEWITNESS") = "Y")
            Return dto
        End Function

        ''' <summary>
        ''' The nurses whose name holds sWord.
        ''' </summary>
        Public Function GetNurses(ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT NR_SLNO, NR_NAME FROM NURSE WHERE NR_NAME ILIKE '%' || @word || '%' ORDER BY NR_NAME", "word", sWord)
        End Function

    End Class

End Namespace
