Namespace Cylaza.Mediware.CAS.Core

    Public Class NurseStationDto
        ''' <summary>
        ''' This is a Boolean, so it reads False until it is set.
        ''' </summary>
        Public Property VERBALORDEREYEWITNESS As Boolean
    End Class

End Namespace
