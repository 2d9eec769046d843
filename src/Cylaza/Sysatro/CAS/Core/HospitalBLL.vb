Imports Cylaza.Sysatro.CAS.SqlDataLayer

Namespace Cylaza.Sysatro.CAS.Core

    Public Class HospitalBLL

        Public Function RetrieveAsDt() As DataTable
            ' Takes no parameters and returns every hospital row unfiltered; an empty table yields
            ' an empty DataTable, not an error.
            Return New SqlHelper().GetDataTable("SELECT hospitalname, hospitaladdress1, hospitaladdress2, hospitaladdress3, hospitaladdress4, hospitalphone, hospitalemail FROM hospital")
        End Function

    End Class

End Namespace
