Namespace Cylaza.Sysatro.CAS.Core
    Public Class BloodBankBLL

        ''' <summary>
        ''' "N" when the patient has no current admission (admitted, not discharged), else that
        ''' admission's id. An empty hospital code means any hospital.
        ''' </summary>
        Public Function ConfirmWhetherAdmitted(ByVal sPatientNo As String, ByVal sHoCode As String) As String
            Dim dt As DataTable = GetTable("SELECT AdmissionID FROM Admission WHERE PtNo = @p0 AND DischargeDate IS NULL AND (@p1 = '' OR HoCode = @p1) ORDER BY AdmitDate DESC", sPatientNo, sHoCode)
            Return If(dt.Rows.Count = 0, "N", dt.Rows(0)("AdmissionID").ToString)
        End Function

    End Class
End Namespace
