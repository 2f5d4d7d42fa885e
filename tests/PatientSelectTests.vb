''' <summary>
''' The page's jobs over HTTP, on the patients of seed.sql; the user signs in at hospital H1.
''' </summary>
Public Class PatientSelectTests

    Private Shared Function Search(ByVal ParamArray boxes() As String) As String
        Return New Browser().PostBack("btnSearch", boxes)
    End Function

    Private Shared Function Pick(ByVal ptype As String, ByVal patientNo As String) As String
        Return New Browser(ptype:=ptype).Pick(patientNo)
    End Function

    <Fact>
    Public Sub Page_OpensSignedInAndSendsOthersToErrorForm()
        Dim html As String = New Browser().Html
        For Each box As String In {"txtSearchPatientID", "txtSearchMobile", "txtSearchFullName", "txtSearchGender", "txtSearchDOB", "txtSearchEmail", "txtSearchNationality"}
            Assert.Contains("id=""" & box & """", html)
        Next

        For Each b As Browser In {New Browser(userCode:=Nothing), New Browser(userCode:="")}
            b.Open("/src/THPatientSelect.aspx")
            Assert.Equal("/src/ErrorForm.aspx", b.Url.AbsolutePath)
            Assert.Contains("<p>Session Expired.</p>", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub Search_ByPartOfName_FindsOnlyThoseNames()
        Dim html As String = Search("txtSearchFullName", "ann")
        Assert.Contains("Anna Smith", html)
        Assert.Contains("Joanna Brown", html)
        Assert.DoesNotContain("Maria Lopez", html)
        Assert.DoesNotContain("Omar Ali", html)
    End Sub

    <Fact>
    Public Sub Search_ByTheOtherBoxes()
        ' Gender is upper-cased and matched whole; with a second box, both must match.
        Dim html As String = Search("txtSearchGender", "f", "txtSearchNationality", "an")
        Assert.Contains("Anna Smith", html)
        Assert.Contains("Maria Lopez", html)
        Assert.DoesNotContain("Joanna Brown", html)
        Assert.DoesNotContain("Omar Ali", html)

        ' Mobile and email match anywhere, without regard to case.
        Assert.Contains("Omar Ali", Search("txtSearchMobile", "11122"))
        Assert.Contains("Joanna Brown", Search("txtSearchEmail", "POST.test"))

        ' The birth date is read as dd/MM/yyyy.
        html = Search("txtSearchDOB", "01/05/1980")
        Assert.Contains("Anna Smith", html)
        Assert.DoesNotContain("Joanna Brown", html)

        ' A number typed short finds the stored number, which the box then shows.
        html = Search("txtSearchPatientID", "102")
        Assert.Contains("Joanna Brown", html)
        Assert.Contains("id=""txtSearchPatientID"" type=""text"" value=""000102""", html)
    End Sub

    <Fact>
    Public Sub Search_Warnings()
        Assert.Contains("ShowError('Warning','Give atleast one criteria')", Search())
        Assert.Contains("ShowError('Warning','Invalid date format')", Search("txtSearchDOB", "31/31/1980"))
        ' A search that fails, here on a page size too large for the grid, says so.
        Assert.Contains("ShowError('Error','Patient search failed')", Search("txtSearchFullName", "ann", "hidHeight", "3000000000"))

        Dim html As String = Search("txtSearchFullName", "zzz")
        Assert.Contains("ShowError('Warning','No patient found in given criteria')", html)
        Assert.DoesNotContain("lnkSelect", html)
    End Sub

    <Fact>
    Public Sub Paging_RerunsTheSearchForThePage()
        Dim b As New Browser()
        Dim html As String = b.PostBack("btnSearch", "txtSearchGender", "F", "hidHeight", "2")
        Assert.Contains("Anna Smith", html)
        Assert.Contains("Joanna Brown", html)
        Assert.DoesNotContain("Maria Lopez", html)

        html = b.PostBack("grdPatients", "__EVENTARGUMENT", "Page$2")
        Assert.Contains("Maria Lopez", html)
        Assert.DoesNotContain("Anna Smith", html)
    End Sub

    <Fact>
    Public Sub Clear_EmptiesTheBoxesAndHidesTheList()
        Dim b As New Browser()
        b.PostBack("btnSearch", "txtSearchFullName", "ann")
        Dim html As String = b.PostBack("btnClear", "txtSearchPatientID", "1", "txtSearchMobile", "2", "txtSearchGender", "F",
            "txtSearchDOB", "01/05/1980", "txtSearchEmail", "a", "txtSearchNationality", "b")
        Assert.DoesNotMatch("<input name=""txtSearch\w+""[^>]*value=""[^""]", html)
        Assert.DoesNotContain("SearchListDiv", html)
    End Sub

    <Fact>
    Public Sub Pick_SendsThePatientAndItsAdmission()
        Dim html As String = New Browser().Pick("101")
        Assert.Contains("SwitchtoRequestEntryPage('000101','IP1','01%2f12%2f2026','D10','','','')", html)
        Assert.DoesNotContain("$('#btClose').show();", html)

        ' Omar's admission ended, so he is not admitted.
        Assert.Contains("SwitchtoRequestEntryPage('000103','','','','','','')", New Browser().Pick("103"))
    End Sub

    <Fact>
    Public Sub Pick_ChecksByRequestType()
        ' M, P and RFND take the IP number at the user's hospital: Maria is admitted at H2 only.
        Assert.Contains("SwitchtoRequestEntryPage('000101','IP1','01%2f12%2f2026','D10','M','','')", Pick("M", "101"))
        Dim html As String = Pick("M", "104")
        Assert.Contains("ShowError('Warning','Cannot able to proceed medicine request for op patients')", html)
        Assert.DoesNotContain("SwitchtoRequestEntryPage('", html)

        ' P: admitted, or a visit today, whose doctor and number are sent.
        Assert.Contains("SwitchtoRequestEntryPage('000101','IP1','01%2f12%2f2026','D10','P','','')", Pick("P", "101"))
        Assert.Contains("SwitchtoRequestEntryPage('000102','','','D20','P','CA','V55')", Pick("P", "102"))
        Assert.Contains("ShowError('Warning','Visit not found for the patient today')", Pick("P", "103"))

        Assert.Contains("SwitchtoRequestEntryPage('000103','','','','R','','')", Pick("R", "103"))
        Assert.Contains("SwitchtoRequestEntryPage('000103','','','','B','','')", Pick("B", "103"))

        ' RFND and S also show the dialog's title bar and close button.
        html = Pick("RFND", "101")
        Assert.Contains("SwitchtoRequestEntryPage('000101','IP1','01%2f12%2f2026','D10','RFND','','')", html)
        Assert.Contains("$('#btClose').show();", html)
        Assert.Contains("ShowError('Warning','Cannot able to proceed medicine refund for op patients')", Pick("RFND", "103"))
        html = Pick("S", "103")
        Assert.Contains("SwitchtoRequestEntryPage('000103','','','','S','','')", html)
        Assert.Contains("$('#btClose').show();", html)
    End Sub

End Class
