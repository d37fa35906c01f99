Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' One patient line of a handover: HandOverSlno and PtNO together pick the stored line to
    ''' cancel or approve.
    ''' </summary>
    Public Class NursingHandoverPntDtls
        Public Property HandOverSlno As String
        Public Property PtNO As String
        Public Property nsCode As String
        Public Property nsApprove As String
    End Class
End Namespace
