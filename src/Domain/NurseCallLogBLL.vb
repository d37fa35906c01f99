Namespace Cylaza.Mediware.CAS.Domain
    Public Class NurseCallLogBLL
        ' Saves one handover from the signed-in user with a line per handed-over patient, and cancels the lines in CancelList, in one transaction.
        Public Function SaveNursingHandover(ByVal Handover As Core.NursingHandover, ByVal HandoverList As List(Of Core.NursingHandoverPntDtls), ByVal CancelList As List(Of Core.NursingHandoverPntDtls)) As Boolean
            Return Save("SaveNursingHandover", Sub(con)
                If HandoverList.Count > 0 Then
                    ' With no patients to hand over, no header row is written, but the
                    ' cancellations below still run.
                    Command(con, "INSERT INTO NursingHandover (ndc_nurseuscode, ndc_tonurseuscode, ndc_remarks, ndd_dutydate) VALUES (@p0, @p1, @p2, @p3)",
                            HttpContext.Current.Session("UserCode"), Handover.Tonursecode, Handover.remarks, Handover.dutydate).ExecuteNonQuery()
                    ' last_insert_rowid() gives the rowid of the header just inserted on this same
                    ' connection, so it must run before any other insert on it; every patient line
                    ' below is stored under that number as ndc_slno.
                    Dim slno As Object = Command(con, "SELECT last_insert_rowid()").ExecuteScalar()
                    For Each PatDetails As Core.NursingHandoverPntDtls In HandoverList
                        Command(con, "INSERT INTO NursingHandoverPatient (ndc_slno, PT_NO, ns_Code) VALUES (@p0, @p1, @p2)", slno, PatDetails.PtNO, PatDetails.nsCode).ExecuteNonQuery()
                    Next
                End If
                ' A line is picked by handover number and patient together. One that matches
                ' nothing updates no row and raises no error. All lines get the one reason from
                ' the header.
                For Each PatDetails As Core.NursingHandoverPntDtls In CancelList
                    Command(con, "UPDATE NursingHandoverPatient SET CancelStatus = 'Y', CancelReason = @p2 WHERE ndc_slno = @p0 AND PT_NO = @p1",
                            PatDetails.HandOverSlno, PatDetails.PtNO, Handover.CancelReason).ExecuteNonQuery()
                Next
            End Sub)
        End Function

        Public Function ApprovalMarkingNursingHandover(ByVal ApproveList As List(Of Core.NursingHandoverPntDtls)) As Boolean
            Return Save("ApprovalMarkingNursingHandover", Sub(con)
                For Each PatDetails As Core.NursingHandoverPntDtls In ApproveList
                    ' The status is stored as given. GetInPatientList filters ApproveStatus
                    ' against "Y" or "N" only, so any other value leaves the line out of both of
                    ' its filtered lists.
                    Command(con, "UPDATE NursingHandoverPatient SET ApproveStatus = @p2 WHERE ndc_slno = @p0 AND PT_NO = @p1",
                            PatDetails.HandOverSlno, PatDetails.PtNO, PatDetails.nsApprove).ExecuteNonQuery()
                Next
            End Sub)
        End Function

        ' Runs Work in one transaction: True when it is committed; False, logged, when it fails.
        Private Function Save(ByVal Method As String, ByVal Work As Action(Of SqliteConnection)) As Boolean
            Try
                ' If Work throws, the transaction is disposed without Commit, and its uncommitted
                ' changes are rolled back with it.
                Using con As SqliteConnection = Open(), trans As SqliteTransaction = con.BeginTransaction()
                    Work(con)
                    trans.Commit()
                End Using
                Return True
            Catch ex As Exception
                Dim objError As New GenFunction
                objError.AddToLogFile("Method : " & Method & " , Exception: " & ex.Message, ex, "", "")
                Return False
            End Try
        End Function

        ' The line of handover HandOverSlno for patient PtNo, with the names of both nurses. The first two arguments are not used here.
        Public Function GetHandOverDetails(ByVal Option1 As String, ByVal Option2 As Object, ByVal HandOverSlno As String, ByVal PtNo As String) As DataTable
            ' The inner join gives no row when the patient is not on that handover. The nurse
            ' joins are LEFT JOINs on UserCode, so a code with no Nurse row still returns the line
            ' with a null name.
            Return GetTable("SELECT f.NurseName AS FromNurse, t.NurseName AS ToNurse, h.ndd_dutydate, h.ndc_nurseuscode, l.ApproveStatus, h.ndc_remarks " &
                            "FROM NursingHandover h JOIN NursingHandoverPatient l ON l.ndc_slno = h.ndc_slno " &
                            "LEFT JOIN Nurse f ON f.UserCode = h.ndc_nurseuscode LEFT JOIN Nurse t ON t.UserCode = h.ndc_tonurseuscode " &
                            "WHERE h.ndc_slno = @p0 AND l.PT_NO = @p1", HandOverSlno, PtNo)
        End Function
    End Class
End Namespace
