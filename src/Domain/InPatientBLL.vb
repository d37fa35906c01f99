Namespace Cylaza.Mediware.CAS.Domain
    Public Class InPatientBLL
        ' The in-patients of an outlet, and of a nursing station unless NSCode is "". ndc_slno is the patient's current
        ' handover (the latest one not cancelled) or "N". Given a user code, only the patients whose current handover is
        ' to that user, approved or not as Approved says. The arguments between NSCode and SearchString are not used here.
        Public Function GetInPatientList(ByVal OutletCode As String, ByVal NSCode As String, ByVal Option1 As Boolean, ByVal Option2 As Object, ByVal Option3 As Boolean, ByVal ModuleCode As String, ByVal SearchString As String, ByVal UserCode As String, ByVal Approved As Boolean, ByVal Option4 As String) As DataTable
            Return GetTable("SELECT p.IPD_DATE, p.PT_NO, p.PatientName, p.RMC_DESC, p.BedNo, p.DoctorName, p.ns_Code, COALESCE(CAST(l.ndc_slno AS TEXT), 'N') AS ndc_slno " &
                            "FROM InPatient p LEFT JOIN NursingHandoverPatient l ON l.PT_NO = p.PT_NO AND l.ndc_slno = " &
                            "(SELECT MAX(c.ndc_slno) FROM NursingHandoverPatient c WHERE c.PT_NO = p.PT_NO AND c.CancelStatus = 'N') " &
                            "LEFT JOIN NursingHandover h ON h.ndc_slno = l.ndc_slno " &
                            "WHERE p.OutletCode = @p0 AND (@p1 = '' OR p.ns_Code = @p1) " &
                            "AND (@p2 = '' OR (h.ndc_tonurseuscode = @p2 AND l.ApproveStatus = @p3)) ORDER BY p.BedNo, p.PT_NO",
                            OutletCode, NSCode, UserCode, If(Approved, "Y", "N"))
        End Function
    End Class
End Namespace
