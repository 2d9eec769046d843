Imports Cylaza.Sysatro.CAS.SqlDataLayer
Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core

    Public Class InfusionTransfusionBLL

        ' The admission's infusion / transfusion entries, in date and start order.
        Public Function GetInfusionTransfusionReport(ByVal objDto As InfusionTransfusionDto) As DataTable
            ' Dates and times come back as DD/MM/YYYY and HH24:MI text, and a null endtime stays
            ' null. Only IP_NO of the DTO is read; id orders entries with equal date and start.
            Return New SqlHelper().GetDataTable("SELECT to_char(entrydate, 'DD/MM/YYYY') AS date, itemlist, docname, to_char(starttime, 'HH24:MI') AS startdate, " &
                "to_char(endtime, 'HH24:MI') AS enddate, username FROM infusion_transfusion WHERE ip_no = @p0 ORDER BY entrydate, starttime, id", objDto.IP_NO)
        End Function

    End Class

End Namespace
