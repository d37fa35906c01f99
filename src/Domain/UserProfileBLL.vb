Namespace Cylaza.Mediware.CAS.Domain
    Public Class UserProfileBLL
        ''' <summary>
        ''' No rows means no nurse is mapped to that user code.
        ''' </summary>
        Public Function GetNurseUserbyUsCode(ByVal UserCode As String) As DataTable
            Return GetTable("SELECT NurseCode, NurseName FROM Nurse WHERE UserCode = @p0", UserCode)
        End Function

        Public Function GetNurseList(ByVal Name As String) As DataTable
            ' The text may match anywhere in the name. An empty text lists every nurse, and % or _
            ' in it act as wildcards.
            Return GetTable("SELECT NurseName, NurseCode, UserCode FROM Nurse WHERE NurseName LIKE '%' || @p0 || '%' ORDER BY NurseName", Name)
        End Function
    End Class
End Namespace
