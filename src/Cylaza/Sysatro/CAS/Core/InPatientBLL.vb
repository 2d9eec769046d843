Imports Cylaza.Sysatro.CAS.SqlDataLayer

Namespace Cylaza.Sysatro.CAS.Core

    Public Class InPatientBLL

        ' The patient's admissions, newest first.
        Public Function GetPatientAdmissonsList(ByVal PT_NO As String) As DataTable
            ' PT_NO is sent as @p0, not pasted into the SQL; ip_no DESC breaks ties between
            ' admissions on one admitdate, so row order stays fixed.
            Return New SqlHelper().GetDataTable("SELECT ip_no, admitdate FROM admission WHERE pt_no = @p0 ORDER BY admitdate DESC, ip_no DESC", PT_NO)
        End Function

        ' The admitted patient, with the age today from the date of birth.
        Public Function GetInPatientInfo(ByVal IP_NO As String) As DataTable
            ' age() gives the interval from date of birth to today; date_part splits it into
            ' years, months and days, each cast to int. An unknown IP_NO returns no rows.
            Return New SqlHelper().GetDataTable("SELECT p.sex, date_part('year', age(p.ptd_dob))::int AS yearage, date_part('month', age(p.ptd_dob))::int AS monthage, " &
                "date_part('day', age(p.ptd_dob))::int AS dayage, p.patientname, p.ptd_dob, p.address1, p.address2, p.address3, a.admitdate, a.bedno " &
                "FROM admission a JOIN patient p ON p.pt_no = a.pt_no WHERE a.ip_no = @p0", IP_NO)
        End Function

    End Class

End Namespace
