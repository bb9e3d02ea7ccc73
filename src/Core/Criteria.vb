Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Conditions for a BLL's Retrieve, each on a DTO property: the operator, the value as SQL
    ''' text (quoted by the caller, e.g. 'D1','D2' for IN) and the word joining it to the
    ''' condition before (empty: AND).
    ''' </summary>
    Public Class Criteria

        Public ReadOnly Property Items As New List(Of String())

        Public Sub Add(ByVal FieldName As String, ByVal sOperator As String, ByVal sValue As String, ByVal sJoin As String)
            Items.Add({FieldName, sOperator, sValue, sJoin})
        End Sub

        ''' <summary>
        ''' The conditions as SQL, each property named by its column in Columns; empty without any.
        ''' </summary>
        Public Function ToSql(ByVal Columns As Dictionary(Of String, String)) As String
            Dim sb As New System.Text.StringBuilder()
            For Each item As String() In Items
                If sb.Length > 0 Then sb.Append(" " & If(item(3) = "", "AND", item(3)) & " ")
                sb.Append(Columns(item(0)) & " " & item(1) & If(item(1).ToUpper() = "IN", " (" & item(2) & ")", " " & item(2)))
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
