Namespace Cylaza.Sysatro.CAS.Core
    Public Class PatientBLL

        ''' <summary>
        ''' The stored form of a typed patient number: digits alone are padded with leading zeros to
        ''' the PatientNoWidth setting in web.config; other text is upper-cased.
        ''' </summary>
        Public Function PatientNumberConvert(ByVal sPatientNo As String) As String
            If sPatientNo.All(AddressOf Char.IsDigit) Then
                Return sPatientNo.PadLeft(CInt(ConfigurationManager.AppSettings("PatientNoWidth")), "0"c)
            End If
            Return sPatientNo.ToUpper
        End Function

        ''' <summary>
        ''' The patients that meet all the criteria. sColumns is the select list and sOrderBy the sort
        ''' order; empty means the grid's columns, by patient number. A LIKE condition matches the
        ''' value anywhere in the column.
        ''' </summary>
        Public Function RetrieveAsDt(ByVal crt As Domain.Criteria, ByVal sColumns As String, ByVal sOrderBy As String) As DataTable
            Dim sSql As String = "SELECT " & If(sColumns = "", "PtNo, PtFullName, PtMobile, PtGender, PtDOB, PtEmail, PtNationality", sColumns) & " FROM Patient"
            Dim values As New List(Of Object)
            For Each c As Object() In crt
                sSql &= If(values.Count = 0, " WHERE ", " " & c(3) & " ") & c(0) &
                    If(c(1) = "LIKE", " LIKE '%' || @p" & values.Count & " || '%'", " " & c(1) & " @p" & values.Count)
                values.Add(c(2))
            Next
            Return GetTable(sSql & " ORDER BY " & If(sOrderBy = "", "PtNo", sOrderBy), values.ToArray)
        End Function

    End Class
End Namespace
