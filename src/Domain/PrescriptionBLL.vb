Namespace Cylaza.Mediware.CAS.Domain

    Public Class PrescriptionBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The medicines given in the ER on the consultation OpnKey, in the order they were entered.
        ''' </summary>
        Public Function LoadERMedications(ByVal OpnKey As Integer) As DataTable
            Return _db.GetDataTable("SELECT M.ERD_EDITTIME AS EditTime, I.ITC_DESC AS FullMedicineName, M.ERC_DOSAGE AS Dosage, M.ERC_UOM AS UOM, M.ERC_ROUTE AS Route, " &
                "D.DOC_NAME AS OrderedDoc, to_char(M.ERD_GIVENTIME, 'DD/MM/YYYY HH24:MI') AS GivenTime, M.ERC_GIVENBY AS GivenBy, M.ERC_CHECKEDBY AS CheckedBy " &
                "FROM ERMEDICATION M LEFT JOIN ITEMMASTER I ON I.IT_CODE = M.IT_CODE LEFT JOIN DOCTOR D ON D.DO_CODE = M.DO_CODE WHERE M.OPN_KEY = @opnkey ORDER BY M.ERD_EDITTIME",
                "opnkey", OpnKey)
        End Function

        ''' <summary>
        ''' The infusions given in the ER on the consultation OpnKey, in the order they were ordered.
        ''' </summary>
        Public Function LoadERInfusions(ByVal OpnKey As Integer) As DataTable
            Return _db.GetDataTable("SELECT F.EID_ORDERDATE AS OrderedOn, to_char(F.EID_ORDERDATE, 'DD/MM/YYYY') AS OrderDate, to_char(F.EID_ORDERDATE, 'HH24:MI') AS OrderTime, " &
                "I.ITC_DESC AS FluidName, F.EIC_INFTIME AS InfTime, F.EIC_ADDITIVES AS Additives, D.DOC_NAME AS OrderedDRName, to_char(F.EID_STARTTIME, 'HH24:MI') AS StartTime, " &
                "to_char(F.EID_ENDTIME, 'HH24:MI') AS EndTime, F.EIC_GIVENBY AS GivenBy, F.EIC_CHECKEDBY AS CheckedBy " &
                "FROM ERINFUSION F LEFT JOIN ITEMMASTER I ON I.IT_CODE = F.IT_CODE LEFT JOIN DOCTOR D ON D.DO_CODE = F.DO_CODE WHERE F.OPN_KEY = @opnkey ORDER BY F.EID_ORDERDATE",
                "opnkey", OpnKey)
        End Function

    End Class

End Namespace
