Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Handover header that SaveNursingHandover writes; its CancelReason goes on every line
    ''' cancelled in the same save.
    ''' </summary>
    Public Class NursingHandover
        Public Property remarks As String
        Public Property dutydate As Date
        Public Property Tonursecode As String
        Public Property CancelReason As String
    End Class
End Namespace
