Namespace Cylaza.Sysatro.CAS.Core
    Public Class PAssessmentBLL

        ''' <summary>
        ''' The IP number (admission id) of the patient's current admission at the hospital, or "".
        ''' </summary>
        Public Function GetPatientIPNo(ByVal sPatientNo As String, ByVal sHoCode As String) As String
            Dim sAdmissionID As String = New BloodBankBLL().ConfirmWhetherAdmitted(sPatientNo, sHoCode)
            Return If(sAdmissionID = "N", "", sAdmissionID)
        End Function

        ''' <summary>
        ''' The patient's visits at the hospital on that date, with vsc_slno and Do_code.
        ''' </summary>
        Public Function GetPatientVisitNo(ByVal sPatientNo As String, ByVal sHoCode As String, ByVal dVisitDate As Date) As DataTable
            Return GetTable("SELECT vsc_slno, Do_code FROM Visit WHERE PtNo = @p0 AND HoCode = @p1 AND date(VisitDate) = date(@p2) ORDER BY vsc_slno DESC", sPatientNo, sHoCode, dVisitDate)
        End Function

    End Class
End Namespace
