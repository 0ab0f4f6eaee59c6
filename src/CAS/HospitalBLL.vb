Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS

    Public Class HospitalBLL

        ' The hospital's name, address, phone and email. Reports use the first row.
        Public Function RetrieveAsDt() As DataTable
            Return DataAccess.GetDataTable("SELECT HospitalName, HospitalAddress1, HospitalAddress2, HospitalAddress3, HospitalAddress4, HospitalPhone, HospitalEmail FROM hospital ORDER BY HospitalId")
        End Function

    End Class

End Namespace
