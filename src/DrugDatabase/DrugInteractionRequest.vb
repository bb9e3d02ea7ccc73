Namespace DrugDatabase

    ''' <summary>
    ''' Request of the drug database's drug_interactions: the drugs, allergies and diagnoses of a patient.
    ''' </summary>
    Public Class DrugInteractionRequest
        Public Property authorisationId As String
        Public Property genericCodes As List(Of String)
        Public Property allergyCodes As List(Of String)
        Public Property icdCodes As List(Of IcdCode)
        Public Property patientProfile As PatientProfile
    End Class

End Namespace
