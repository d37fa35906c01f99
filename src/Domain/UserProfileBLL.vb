Namespace Cylaza.Mediware.CAS.Domain
    Public Class UserProfileBLL
        Public Function GetNurseUserbyUsCode(ByVal UserCode As String) As DataTable
            Return GetTable("SELECT NurseCode, NurseName FROM Nurse WHERE UserCode = @p0", UserCode)
        End Function
    End Class
End Namespace
