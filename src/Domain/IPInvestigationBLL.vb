Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPInvestigationBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Investigations ordered under the verbal order, with their type as PROCNAME and the
        ''' request time as dd/MM/yyyy hh:mm:ss AM text.
        ''' </summary>
        Public Function LoadInvestigationsForVerbalOrder(ByVal VonSlno As Integer, ByVal IpNo As String) As DataTable
            Return _db.GetDataTable("SELECT M.PD_TYPE AS PROCNAME, to_char(I.IID_REQDATE, 'DD/MM/YYYY HH12:MI:SS AM') AS ReqDate, M.PDC_DESC AS Description, I.IIC_REMARKS AS Remarks " &
                "FROM IPINVESTIGATION I JOIN PROCEDUREMASTER M ON M.PD_CODE = I.PD_CODE WHERE I.VON_SLNO = @vonslno AND I.IP_NO = @ipno ORDER BY M.PD_TYPE, I.IID_REQDATE DESC",
                "vonslno", VonSlno, "ipno", IpNo)
        End Function

    End Class

End Namespace
