' Lets a user search patients by any of seven criteria and pick one to continue to a request entry
' screen. SearchPatient builds a Criteria list from the non-empty search boxes and binds the
' matches to grdPatients; paging re-runs the same search. Selecting a row fires
' grdPatients_RowCommand, which gathers admission details and, depending on the ptype request
' value, checks in-patient or visit status before calling the client function
' SwitchtoRequestEntryPage. All feedback reaches the browser as registered client script, and
' every request needs a UserCode in session.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Drawing

Public Class Theatre_THPatientSelect
    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManager2 As Global.System.Web.UI.ScriptManager
    Protected WithEvents UpdateProgress1 As Global.System.Web.UI.UpdateProgress
    Protected WithEvents divPatientTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtSearchPatientID As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSearchMobile As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSearchFullName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSearchGender As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSearchDOB As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSearchEmail As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSearchNationality As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnClear As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents AppSearchs As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grdPatients As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents SearchListDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents AppHistoryGrid As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents AppHistoryDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hidHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents UpdatePanel2 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents PatientSelect As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Shared helper used for date parsing, error logging and client script registration; it lives
    ''' as long as the page instance, so one per request.
    ''' </summary>
    Private _genFun As New GenFunction

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Len of a missing session value is 0, so an absent UserCode counts as expired;
        ' Response.Redirect ends the response by default, so nothing below runs.
        If Len(Session("UserCode")) <= 0 Then
            Response.Redirect("ErrorForm.aspx?Message=Session Expired.")
        End If

        ' The history panel is hidden on every load, postbacks included.
        AppHistoryDiv.Visible = False

        If Not IsPostBack Then
        End If
    End Sub

    Protected Sub btnSearch_ServerClick(sender As Object, e As System.EventArgs) Handles btnSearch.ServerClick
        ' Clears any earlier banner before the new search posts its own warnings.
        ShowMessage("")
        SearchPatient()

    End Sub

    Protected Sub grdPatients_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grdPatients.PageIndexChanging
        ' The grid keeps no data between postbacks, so the new page index is set first and
        ' SearchPatient re-queries and rebinds, letting the index pick the page from the fresh
        ' rows.
        grdPatients.PageIndex = e.NewPageIndex
        SearchPatient()
    End Sub

    Protected Sub grdPatients_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdPatients.RowCommand
        If e.CommandName = "SelectItem" Then

            Dim sAppID As String = ""
            Dim dt As DataTable = New DataTable()
            Dim sAdmitDate As String = ""
            Dim sDocCode As String = ""
            Dim sPatientType As String = ""
            Dim sOrderStatus As String = ""
            Dim sVisitNO As String = ""
            Dim objBloodBLL As BloodBankBLL = New BloodBankBLL()
            Dim sNotAdmited As String
            ' Any value other than "N" is taken as the admission ID, which is then used to read
            ' the admit date and doctor code.
            sNotAdmited = objBloodBLL.ConfirmWhetherAdmitted(e.CommandArgument.ToString.Trim, "")
            If sNotAdmited <> "N" Then
                sAppID = sNotAdmited
                dt = New InPatientBLL().GetInPatientInfo(sAppID)
                If dt.Rows.Count > 0 Then
                    If Not IsDBNull(dt.Rows(0)("AdmitDate")) Then
                        ' The date becomes dd/MM/yyyy and each slash is replaced by %2f, the
                        ' URL-encoded slash.
                        sAdmitDate = Format(dt.Rows(0)("AdmitDate"), "dd/MM/yyyy")
                        sAdmitDate = Trim(sAdmitDate.Replace("/", "%2f"))
                    End If

                    If Not IsDBNull(dt.Rows(0)("DoCode")) Then
                        sDocCode = Trim(dt.Rows(0)("DoCode").ToString)
                    End If

                End If
            End If


            ' Request checks the query string, form, cookies and server variables. When ptype is
            ' empty or matches none of the branches, sPatientType stays empty and the client call
            ' below still runs.
            If Len(Trim(Request("ptype"))) > 0 Then
                'Medicine Request, only for IP patients
                If Request("ptype") = "M" Then
                    Dim sIPNo As String = ""
                    ' An IP number for this patient at the session's HoCode marks an in-patient;
                    ' an empty result stops the selection with a warning.
                    sIPNo = New PAssessmentBLL().GetPatientIPNo(e.CommandArgument.ToString.Trim, Session("HoCode"))
                    If sIPNo.Trim.Length > 0 Then
                        sPatientType = "M"
                    Else
                        _genFun.RunScript(Me, "ShowError('Warning','Cannot able to proceed medicine request for op patients');", False)
                        Exit Sub
                    End If
                    'medicine request

                ElseIf Request("ptype") = "P" Then 'Pharmacy
                    Dim sIPNo As String = ""
                    sIPNo = New PAssessmentBLL().GetPatientIPNo(e.CommandArgument.ToString.Trim, Session("HoCode"))
                    If sIPNo.Trim.Length > 0 Then
                        sPatientType = "P"
                    Else
                        ' Patients without an IP number need a visit dated today. The first row
                        ' supplies the visit number and a doctor code that replaces any admission
                        ' doctor, and order status becomes CA.
                        Dim dtVisit As DataTable = New PAssessmentBLL().GetPatientVisitNo(e.CommandArgument.ToString.Trim, Session("HoCode"), Date.Today)
                        If dtVisit.Rows.Count > 0 Then
                            sPatientType = "P"
                            sOrderStatus = "CA"
                            sVisitNO = dtVisit.Rows(0)("vsc_slno").ToString
                            sDocCode = dtVisit.Rows(0)("Do_code").ToString
                        Else
                            _genFun.RunScript(Me, "ShowError('Warning','Visit not found for the patient today');", False)
                            Exit Sub
                        End If
                    End If

                ElseIf Request("ptype") = "R" Then
                    ' R, B and S are passed through without any patient check.
                    sPatientType = "R"
                ElseIf Request("ptype") = "B" Then
                    sPatientType = "B"

                ElseIf Request("ptype") = "RFND" Then
                    Dim sIPNo As String = ""
                    ' Refunds use the same in-patient test as medicine requests.
                    sIPNo = New PAssessmentBLL().GetPatientIPNo(e.CommandArgument.ToString.Trim, Session("HoCode"))
                    If sIPNo.Trim.Length > 0 Then
                        sPatientType = "RFND"
                    Else
                        _genFun.RunScript(Me, "ShowError('Warning','Cannot able to proceed medicine refund for op patients');", False)
                        Exit Sub
                    End If

                ElseIf Request("ptype") = "S" Then
                    sPatientType = "S"
                End If

            End If
            ' All seven values are JavaScript-string-encoded before being placed in single-quoted
            ' arguments, in a fixed order: patient, admission ID, admit date, doctor, type, order
            ' status, visit number. Passing True wraps the call in document.ready.
            RunScript("SwitchtoRequestEntryPage('" + HttpUtility.JavaScriptStringEncode(e.CommandArgument.ToString.Trim) + "','" & HttpUtility.JavaScriptStringEncode(sAppID) & "','" & HttpUtility.JavaScriptStringEncode(sAdmitDate) & "','" & HttpUtility.JavaScriptStringEncode(sDocCode) & "','" & HttpUtility.JavaScriptStringEncode(sPatientType) & "','" & HttpUtility.JavaScriptStringEncode(sOrderStatus) & "','" & HttpUtility.JavaScriptStringEncode(sVisitNO) & "')", True)

            If Len(Trim(Request("ptype"))) > 0 Then
                ' For RFND and S the parent window's jQuery UI dialog title bar and close button
                ' are restyled and shown, and the dialog title text is blanked.
                If Request("ptype") = "RFND" Or Request("ptype") = "S" Then
                    RunScript("window.parent.$('.ui-dialog-titlebar').show();", True)
                    RunScript("$('#btClose').show();", True)
                    RunScript("window.parent.$('.ui-dialog-titlebar').css({'display': 'block','position': 'absolute','margin-left': '97%'});", True)
                    RunScript("window.parent.$('.ui-dialog-titlebar-close').css('display', 'block');", True)
                    RunScript("window.parent.$('span[id*=ui-id-]').text('');", True)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs for both the search button and paging, so it rebuilds criteria from the boxes each
    ''' time.
    ''' </summary>
    Private Sub SearchPatient()
        Dim objBo As New PatientBLL
        Dim crt As New Criteria
        Dim dt As New DataTable
        Dim tmpDate As Date
        Try
            ' Single quotes are stripped and values trimmed, then written back so the boxes show
            ' the cleaned text after the postback.
            txtSearchPatientID.Value = txtSearchPatientID.Value.Replace("'", "").Trim
            txtSearchMobile.Value = txtSearchMobile.Value.Replace("'", "").Trim
            txtSearchFullName.Value = txtSearchFullName.Value.Replace("'", "").Trim
            txtSearchGender.Value = txtSearchGender.Value.Replace("'", "").Trim
            txtSearchDOB.Value = txtSearchDOB.Value.Replace("'", "").Trim
            txtSearchEmail.Value = txtSearchEmail.Value.Replace("'", "").Trim
            txtSearchNationality.Value = txtSearchNationality.Value.Replace("'", "").Trim

            crt.Clear()
            ' The grid is emptied first, so an early exit for a bad date or no criteria leaves no
            ' stale results.
            grdPatients.DataSource = Nothing
            grdPatients.DataBind()

            If txtSearchPatientID.Value.Trim.Length > 0 Then
                ' The entered ID is normalised by PatientNumberConvert, and the converted value is
                ' also pushed into the browser box by script.
                txtSearchPatientID.Value = objBo.PatientNumberConvert(txtSearchPatientID.Value.Trim)
                RunScript("$('#txtSearchPatientID').val('" + HttpUtility.JavaScriptStringEncode(txtSearchPatientID.Value) + "')")
                ' All criteria are joined with AND. ID, gender (upper-cased) and DOB match
                ' exactly; mobile, name, email and nationality use LIKE.
                crt.Add("PtNo", "=", txtSearchPatientID.Value.Trim, "AND")
            End If

            If txtSearchMobile.Value.Trim.Length > 0 Then
                crt.Add("PtMobile", "LIKE", txtSearchMobile.Value.Trim, "AND")
            End If

            If txtSearchFullName.Value.Trim.Length > 0 Then
                crt.Add("PtFullName", "LIKE", txtSearchFullName.Value.Trim, "AND")
            End If

            If txtSearchGender.Value.Trim.Length > 0 Then
                crt.Add("PtGender", "=", txtSearchGender.Value.Trim.ToUpper, "AND")
            End If

            If txtSearchDOB.Value.Trim.Length > 0 Then
                ' DOB must parse as dd/MM/yyyy. Otherwise the user is warned and no query runs.
                If _genFun.ConvertToDate(txtSearchDOB.Value, tmpDate, "dd/MM/yyyy") Then
                    crt.Add("PtDOB", "=", tmpDate, "AND")
                Else
                    _genFun.RunScript(Me, "ShowError('Warning','Invalid date format')", False)
                    txtSearchDOB.Focus()
                    Exit Sub
                End If

            End If

            If txtSearchEmail.Value.Trim.Length > 0 Then
                crt.Add("PtEmail", "LIKE", txtSearchEmail.Value.Trim, "AND")
            End If

            If txtSearchNationality.Value.Trim.Length > 0 Then
                crt.Add("PtNationality", "LIKE", txtSearchNationality.Value.Trim, "AND")
            End If

            ' With every box empty no query is made; the results area is still shown, holding the
            ' emptied grid.
            If crt.Count = 0 Then
                SearchListDiv.Visible = True
                SearchListDiv.Style("Display") = "block"
                _genFun.RunScript(Me, "ShowError('Warning','Give atleast one criteria')", False)
                txtSearchPatientID.Focus()
                Exit Sub
            End If

            dt = objBo.RetrieveAsDt(crt, "", "")

            ' The client-set hidden value drives page size only when above 1. For example, "12"
            ' gives 12 rows per page, while blank or non-numeric text gives Val 0 and keeps the
            ' current size.
            If Val(hidHeight.Value) > 1 Then grdPatients.PageSize = Val(hidHeight.Value)

            grdPatients.DataSource = dt
            grdPatients.DataBind()
            txtSearchPatientID.Focus()

            ' An empty table is rebound as Nothing and a warning is shown alongside the empty
            ' grid.
            If dt.Rows.Count = 0 Then
                grdPatients.DataSource = Nothing
                grdPatients.DataBind()
                _genFun.RunScript(Me, "ShowError('Warning','No patient found in given criteria')", False)
                txtSearchPatientID.Focus()
            End If

            SearchListDiv.Visible = True
            SearchListDiv.Style("Display") = "block"
        Catch ex As Exception
            ' Failures are logged with the method name, message and raw URL, and the user sees a
            ' generic error.
            dt.Dispose()
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFun.RunScript(Me, "ShowError('Error','Patient search failed')", False)
        End Try
    End Sub

    ''' <summary>
    ''' ScriptManager registration works for both UpdatePanel partial postbacks and full postbacks.
    ''' Each block needs its own key, so the key joins a seconds timestamp with Rnd output, letting
    ''' several scripts in one request, such as the six in RowCommand, coexist.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.[GetType](), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        Dim strScript As String

        ' An empty message hides and clears divMessage.
        If sMessage = "" Then
            strScript = "$('#divMessage').html('').hide();"
        Else
            ' The message is placed into divMessage and shown. With bAutoHide it fades out after
            ' 6000 ms.
            strScript = "$('#divMessage').html('" + sMessage + "');$('#divMessage').show();"
            If bAutoHide = True Then
                strScript += "$('#divMessage').delay(6000).fadeOut('slow');"
            End If
        End If

        ScriptManager.RegisterClientScriptBlock(Me, Me.[GetType](), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(500), strScript, True)

    End Sub

    Protected Sub btnClear_ServerClick(sender As Object, e As System.EventArgs) Handles btnClear.ServerClick
        txtSearchDOB.Value = ""
        txtSearchEmail.Value = ""
        txtSearchFullName.Value = ""
        txtSearchGender.Value = ""
        txtSearchMobile.Value = ""
        txtSearchNationality.Value = ""
        txtSearchPatientID.Value = ""
        ' Results are hidden both server-side and by inline style, matching how SearchPatient
        ' shows them.
        SearchListDiv.Visible = False
        SearchListDiv.Style("Display") = "none"
        txtSearchPatientID.Focus()
    End Sub

    Public Function IsEmail(ByVal email As String) As Boolean
        ' Static keeps one compiled Regex per page instance. No IgnoreCase is set, so only
        ' lowercase letters match, and the address must end in a 2 to 4 letter suffix.
        Static emailReg As New Regex("^[_a-z0-9-]+(.[a-z0-9-]+)@[a-z0-9-]+(.[a-z0-9-]+)*(.[a-z]{2,4})$")
        IsEmail = emailReg.IsMatch(email)
    End Function

    Protected Function SetRowColor(ByVal sRowType As String) As Color
        ' Rows of type "R" get LightYellow; every other value gets White.
        Return IIf(sRowType = "R", Drawing.Color.LightYellow, Drawing.Color.White)
    End Function

    Public Sub BindGridColor()
        Try
            Dim i As Integer = 0
            For i = 0 To AppHistoryGrid.Rows.Count - 1
                ' Cell 5 holds the row type. "R" rows have their first four cells shaded, and cell
                ' 5 is then hidden in every row.
                If AppHistoryGrid.Rows(i).Cells(5).Text.Trim = "R" Then
                    AppHistoryGrid.Rows(i).Cells(0).BackColor = Color.LightGoldenrodYellow
                    AppHistoryGrid.Rows(i).Cells(1).BackColor = Color.LightGoldenrodYellow
                    AppHistoryGrid.Rows(i).Cells(2).BackColor = Color.LightGoldenrodYellow
                    AppHistoryGrid.Rows(i).Cells(3).BackColor = Color.LightGoldenrodYellow
                End If

                AppHistoryGrid.Rows(i).Cells(5).Visible = False
            Next

            ' HeaderRow is only touched when rows exist, so an empty grid skips hiding the header
            ' cell.
            If AppHistoryGrid.Rows.Count > 0 Then
                AppHistoryGrid.HeaderRow.Cells(5).Visible = False
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
