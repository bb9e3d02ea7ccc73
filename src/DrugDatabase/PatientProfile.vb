Namespace DrugDatabase

    ''' <summary>
    ''' The patient of a drug_interactions request: the encounter given by the page, the demographics filled in.
    ''' </summary>
    Public Class PatientProfile
        Public Property patientId As String
        Public Property encounterType As String
        Public Property encounterID As String
        Public Property doctorCode As String
        Public Property gender As String
        Public Property yearAge As Integer
        Public Property monthAge As Integer
        Public Property dayAge As Integer
        Public Property lactating As Boolean
    End Class

End Namespace
