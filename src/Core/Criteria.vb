Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Conditions of a Retrieve, each a field, an operator and a value written as SQL; they are
    ''' joined by the word given with each, AND when it is empty. The value list of IN goes in brackets.
    ''' </summary>
    Public Class Criteria

        Private ReadOnly _sql As New System.Text.StringBuilder()

        Public Sub Add(ByVal sField As String, ByVal sOperator As String, ByVal sValue As String, ByVal sJoin As String)
            If _sql.Length > 0 Then _sql.Append(" " & If(sJoin = "", "AND", sJoin) & " ")
            _sql.Append(sField & " " & sOperator & " " & If(sOperator.ToUpper().EndsWith("IN"), "(" & sValue & ")", sValue))
        End Sub

        ''' <summary>The conditions as a WHERE clause body; no condition gives 1 = 1.</summary>
        Public Overrides Function ToString() As String
            Return If(_sql.Length = 0, "1 = 1", _sql.ToString())
        End Function

    End Class

End Namespace
