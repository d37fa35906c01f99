' Drives the hosted page over HTTP with full postbacks, as ./site.sh test serves it. Each test puts its own nurses A, B and C
' and in-patients P1 to P3 of one station, and P9 of another, into the database under codes of its own.
Public Class NursingHandoverPageTests
    ''' <summary>
    ''' SITE_URL, when set, replaces the default local address.
    ''' </summary>
    Private Shared ReadOnly SiteUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own eight hex digits to
    ''' prefix every code it writes. Tests sharing the database do not see each other's rows, and
    ''' none need cleaning up.
    ''' </summary>
    Private ReadOnly Prefix As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        For Each Name As String In {"A", "B", "C"}
            ' @p0 is both nurse code and user code, so nurse B's codes are both Prefix & "B", as
            ' the nurse list test expects.
            Exec("INSERT INTO Nurse VALUES (@p0, @p1, @p0)", Prefix & Name, "Nurse " & Name & Prefix)
        Next
        For Each Pt As String In {"P1", "P2", "P3", "P9"}
            ' P9 is placed at station Prefix & "NX", while Browser signs in at Prefix & "NS", so
            ' P9 should never be listed.
            Exec("INSERT INTO InPatient VALUES (@p0, 'Patient', '2026-12-01', 'Ward', @p0, 'Doctor', @p1, @p2)", Prefix & Pt, Prefix & If(Pt = "P9", "NX", "NS"), Prefix & "O")
        Next
    End Sub

    Private Sub Exec(ByVal Sql As String, ByVal ParamArray Values() As Object)
        ' Opens its own connection to the file that NURSING_DB names, with the same @pN numbering
        ' as NursingDb.Command.
        Using con As New SqliteConnection("Data Source=" & Environment.GetEnvironmentVariable("NURSING_DB"))
            con.Open()
            Dim cmd As New SqliteCommand(Sql, con)
            For i As Integer = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' A handover of one patient, made straight in the database.
    Private Sub Handover(ByVal FromNurse As String, ByVal ToNurse As String, ByVal Pt As String, ByVal ApproveStatus As String)
        ' Both statements run in one command on one connection, so last_insert_rowid() ties the
        ' patient line to the header just inserted. ApproveStatus is "N" for pending and "Y" for
        ' approved, the two values GetInPatientList filters on.
        Exec("INSERT INTO NursingHandover (ndc_nurseuscode, ndc_tonurseuscode, ndd_dutydate) VALUES (@p0, @p1, datetime('now')); " &
             "INSERT INTO NursingHandoverPatient (ndc_slno, PT_NO, ns_Code, ApproveStatus) VALUES (last_insert_rowid(), @p2, @p3, @p4)",
             Prefix & FromNurse, Prefix & ToNurse, Prefix & Pt, Prefix & "NS", ApproveStatus)
    End Sub

    Private Class Browser
        ''' <summary>
        ''' The cookie container keeps the session cookie from sign-in, so each later post acts as
        ''' the same signed-in user.
        ''' </summary>
        Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {
            .BaseAddress = New Uri(SiteUrl)}
        Public Html As String

        Public Sub New(ByVal UserCode As String, ByVal Prefix As String)
            ' The client follows the sign-in redirect, so Html starts as the handover page for
            ' this user and station.
            Html = Client.GetStringAsync("SignIn.axd?UserCode=" & UserCode & "&NSCode=" & Prefix & "NS&OutletCode=" & Prefix & "O").Result
        End Sub

        ' Posts the page back as a browser does when Target is clicked, with the given name and value pairs.
        Public Function Post(ByVal Target As String, ByVal ParamArray Fields() As String) As String
            ' The view state is taken from the last page. A clicked rdBtn_ target becomes the
            ' chosen filter; otherwise the radio that is checked now is posted again, so the
            ' filter holds across posts.
            Dim Form As New Dictionary(Of String, String) From {
                {"__VIEWSTATE", Regex.Match(Html, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value},
                {"__EVENTTARGET", Target},
                {"GridFilter", If(Target.StartsWith("rdBtn_"), Target, Regex.Match(Html, "value=""(rdBtn_\w+)"" checked").Groups(1).Value)}}
            ' Fields come in name, value pairs, so their count must be even. For example,
            ' Post("btSave", name, "on") adds a single field.
            For i As Integer = 0 To Fields.Length - 1 Step 2
                Form(Fields(i)) = Fields(i + 1)
            Next
            ' Html is replaced by the response, so Row and Name read the newest page.
            Html = Client.PostAsync("NS/NursingHandover.aspx", New FormUrlEncodedContent(Form)).Result.Content.ReadAsStringAsync().Result
            Return Html
        End Function

        ' The listed row of a patient, or Nothing when the patient is not listed.
        Public Function Row(ByVal PtNo As String) As String
            ' Skip(1) drops the text before the first row. A row matches when it holds the
            ' attribute value="<PtNo>".
            Return Html.Split({"<tr class='RwData'>"}, StringSplitOptions.None).Skip(1).FirstOrDefault(Function(r) r.Contains("value=""" & PtNo & """"))
        End Function

        ' The posted name of a control in a patient's row.
        Public Function Name(ByVal PtNo As String, ByVal Control As String) As String
            ' Takes the full posted name ending in $ and the control, such as the name under which
            ' a row's checkbox posts "on".
            Return Regex.Match(Row(PtNo), "name=""([^""]*\$" & Control & ")""").Groups(1).Value
        End Function
    End Class

    <Fact>
    Public Sub MappedNurseSeesHerNameAndTheStationsPatients()
        Dim Page As New Browser(Prefix & "A", Prefix)
        ' The signed-in nurse's name is shown as an input's value.
        Assert.Contains("value=""Nurse A" & Prefix & """", Page.Html)
        Assert.NotNull(Page.Row(Prefix & "P1"))
        Assert.NotNull(Page.Row(Prefix & "P3"))
        Assert.Null(Page.Row(Prefix & "P9"))
        ' A user mapped to a nurse with no nurse code: the list cannot load, and the page says so.
        Exec("INSERT INTO Nurse VALUES (NULL, @p0, @p0)", Prefix & "D")
        ' The list cannot load for a user whose nurse has a null code.
        Assert.Contains("ShowError('Error','Failed to load patient list')", New Browser(Prefix & "D", Prefix).Html)
    End Sub

    <Fact>
    Public Sub UserMappedToNoNurseIsWarnedAndCannotSave()
        Dim Page As New Browser(Prefix & "Z", Prefix)
        Assert.Contains("Please map a nurse with loggined user to continue", Page.Html)
        ' The lookahead finds id="btSave" anywhere in the same input tag, so the attributes' order
        ' does not matter.
        Assert.Matches("<input(?=[^>]*id=""btSave"")[^>]*disabled=""disabled""", Page.Html)
    End Sub

    <Fact>
    Public Sub HandingOverTwoPatientsMarksBothRows()
        Dim Page As New Browser(Prefix & "A", Prefix)
        ' Ticks P1 and P2 and names B both by visible text and by the hidden user code.
        Page.Post("btSave", Page.Name(Prefix & "P1", "chkConfirm"), "on", Page.Name(Prefix & "P2", "chkConfirm"), "on",
                  "txtNurses", "Nurse B" & Prefix, "hdnToNursesUser", Prefix & "B", "txtremarks", "Stable")
        Assert.Contains("ShowError('Info','Data updated successfully')", Page.Html)
        For Each Pt As String In {"P1", "P2"}
            Assert.Contains(">Nurse B" & Prefix & "</td>", Page.Row(Prefix & Pt))
            ' The duty date cell must parse to today's date.
            Assert.Equal(Date.Today, Date.Parse(Regex.Match(Page.Row(Prefix & Pt), "tdDutyDate[^>]*>([^<]+)<").Groups(1).Value).Date)
        Next
        ' P3 still offers its confirm box, so it was not handed over.
        Assert.Contains("chkConfirm", Page.Row(Prefix & "P3"))
    End Sub

    <Fact>
    Public Sub SavingWithNothingTickedWarns()
        Dim Page As New Browser(Prefix & "A", Prefix)
        Assert.Contains("ShowError('Warning','Please select atleast one patient')", Page.Post("btSave"))
    End Sub

    <Fact>
    Public Sub HandoverWithNoToNurseIsRefused()
        Dim Page As New Browser(Prefix & "A", Prefix)
        Page.Post("btSave", Page.Name(Prefix & "P1", "chkConfirm"), "on")
        Assert.Contains("ShowError('Warning','Please select handover to nurse')", Page.Html)
        ' No handover was stored, so P1's To Nurse cell stays empty.
        Assert.Equal("", Regex.Match(Page.Row(Prefix & "P1"), "tdToNurse[^>]*>([^<]*)<").Groups(1).Value)
    End Sub

    <Fact>
    Public Sub CancellingOwnPendingHandoverAsksForAReasonThenFreesThePatient()
        Handover("A", "B", "P1", "N")
        Dim Page As New Browser(Prefix & "A", Prefix)
        Dim Cancel As String = Page.Name(Prefix & "P1", "chkCancel")
        ' The first post, with no reason, only gets the prompt script back. The second gives the
        ' reason and cancels.
        Assert.Contains("cancelreason();", Page.Post("btSave", Cancel, "on"))
        Page.Post("btSave", Cancel, "on", "hdnreason", "Shift changed")
        Assert.Contains("ShowError('Info','Data updated successfully')", Page.Html)
        ' A cancelled line is ignored when the current handover is picked, so P1 can be handed
        ' over again and has nothing left to cancel.
        Assert.Contains("chkConfirm", Page.Row(Prefix & "P1"))
        Assert.DoesNotContain("chkCancel", Page.Row(Prefix & "P1"))
    End Sub

    <Fact>
    Public Sub ApprovingInApprovalPendingTakesThePatientOffTheList()
        Handover("A", "B", "P1", "N")
        Dim Page As New Browser(Prefix & "B", Prefix)
        ' A post with only a radio as target switches the filter before the approve box is looked
        ' up.
        Page.Post("rdBtn_Pending")
        Page.Post("btSave", Page.Name(Prefix & "P1", "ChkApprove"), "on")
        Assert.Contains("ShowError('Info','Data updated successfully')", Page.Html)
        ' Once approved, the line is no longer pending, so P1 drops off the pending list.
        Assert.Null(Page.Row(Prefix & "P1"))
    End Sub

    <Fact>
    Public Sub ApprovedFilterListsWhatWasApprovedToTheUser()
        Handover("A", "B", "P1", "Y")
        Handover("A", "B", "P2", "N")
        Dim Page As New Browser(Prefix & "B", Prefix)
        ' P1, approved to B, is listed with its sender's name; P2, still pending, is not.
        Page.Post("rdBtn_Handover")
        Assert.Contains(">Nurse A" & Prefix & "</td>", Page.Row(Prefix & "P1"))
        Assert.Null(Page.Row(Prefix & "P2"))
    End Sub

    <Fact>
    Public Sub FiltersShowOnlyHandoversToTheSignedInUser()
        Handover("A", "B", "P1", "N")
        Handover("A", "C", "P2", "N")
        Handover("A", "C", "P3", "Y")
        ' B must not see the handovers made to C under either filter.
        Dim Page As New Browser(Prefix & "B", Prefix)
        Page.Post("rdBtn_Pending")
        Assert.NotNull(Page.Row(Prefix & "P1"))
        Assert.Null(Page.Row(Prefix & "P2"))
        Page.Post("rdBtn_Handover")
        Assert.Null(Page.Row(Prefix & "P3"))
    End Sub

    <Fact>
    Public Sub NurseListFindsNursesByPartOfTheirName()
        Dim Client As New HttpClient With {.BaseAddress = New Uri(SiteUrl)}
        ' "se B" plus the prefix matches inside "Nurse B" plus the prefix, and only that nurse.
        Dim Json As String = Client.GetStringAsync("NS/NurseList.axd?term=se B" & Prefix).Result
        Assert.Contains("""NurseName"":""Nurse B" & Prefix & """,""NurseCode"":""" & Prefix & "B"",""UserCode"":""" & Prefix & "B""", Json)
        Assert.DoesNotContain("Nurse A" & Prefix, Json)
        ' A term that matches no one returns an empty JSON array.
        Assert.Equal("[]", Client.GetStringAsync("NS/NurseList.axd?term=" & Prefix & "nobody").Result)
    End Sub
End Class
