Namespace Cylaza.Sysatro.CAS.Core
    Public Class InPatientBLL

        ''' <summary>
        ''' The admission's row, with AdmitDate and DoCode.
        ''' </summary>
        Public Function GetInPatientInfo(ByVal sAdmissionID As String) As DataTable
            Return GetTable("SELECT * FROM Admission WHERE AdmissionID = @p0", sAdmissionID)
        End Function

    End Class
End Namespace
