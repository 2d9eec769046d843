Imports Cylaza.Sysatro.CAS.SqlDataLayer
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain


''' <summary>
''' Renders a printable infusion and transfusion summary for one inpatient admission. On first load,
''' Page_Load calls CheckSession and then two builders, each of which assembles HTML by string
''' concatenation and assigns it to a server-side div. LoadInPatientInfo fills the hospital header
''' and patient details, and LoadInfusionTransfusionInfo fills the entry table. Both builders pick
''' the admission the same way: they use IpNo from the request, or otherwise the first admission
''' returned for PT_NO. Each builder catches and logs its own exceptions, so a failure in one leaves
''' only its own divs empty.
''' </summary>
Public Class NS_InfusionTransfusionSummaryPrint
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' These control fields are bound by ID to elements in the page markup; the code below writes
    ''' into div_patientInfo, divIPPatientInfo and Div_Entry and can hide btnClose.
    ''' </summary>
    Protected WithEvents spTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgPrint As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents btnClose As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents div_patientInfo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents IPPatientInfo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divIPPatientInfo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Div_Entry As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PrintAreaDiv As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frmPrintPreview As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Typed accessor for the current request's profile, returned straight from the HttpContext.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    ''' <summary>
    ''' Typed accessor for the application object, cast to the site's global class.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    ''' <summary>
    ''' Builds the six-column entry table for the chosen admission and places it in Div_Entry,
    ''' reading report rows one at a time through a DataTableReader.
    ''' </summary>
    Private Sub LoadInfusionTransfusionInfo()
        ' objLog is used only in the Catch block, to write the exception text to a file.
        Dim objLog As New AppSettings
        Try


            Dim StrHTML As String = ""
            Dim objInfusionTransfusionDto As New InfusionTransfusionDto
            Dim objInfusionTransfusionBll As New InfusionTransfusionBLL
            Dim DT As New DataTable
            Dim objInpatientBLL As New InPatientBLL

            ' Request(...) searches query string, form, cookies and server variables. Without
            ' IpNo, the first row of the patient's admissions list supplies IP_NO; if that list is
            ' empty, Rows(0) throws and the catch logs it, leaving Div_Entry as it was.
            If Request("IpNo") Is Nothing Then
                DT = objInpatientBLL.GetPatientAdmissonsList(Request("PT_NO"))
                objInfusionTransfusionDto.IP_NO = DT.Rows(0).Item("IP_NO").ToString
            Else
                objInfusionTransfusionDto.IP_NO = Request("IpNo")
            End If

            ' The report columns are read by name (Date, ItemList, DocName, startdate, enddate,
            ' UserName), so a renamed or missing column throws inside the loop.
            Dim DR As DataTableReader = objInfusionTransfusionBll.GetInfusionTransfusionReport(objInfusionTransfusionDto).CreateDataReader

            ' The header row fixes the column order that every data row below must follow, cell
            ' for cell.
            StrHTML = "<table  cellpadding='3' cellspacing='1' border='1' rules='all' width='100%' style='margin-bottom: 25px;margin-top: 20px; line-height: 15px;'>"
            StrHTML = StrHTML & "<tr bgcolor='#e3e2e2'>"
            StrHTML = StrHTML & "<th style='width:7%;text-align:left'   >DATE</th>"
            StrHTML = StrHTML & "<th  style='width:40%;text-align:left'  >FLUID/BLOOD/BLOOD PRODUCT</th>"
            StrHTML = StrHTML & "<th  style='width:20%;text-align:left'  >NAME OF DOCTOR</th>"
            StrHTML = StrHTML & "<th style='width:10%;text-align:left' >START TIME</th>"
            StrHTML = StrHTML & "<th style='width:10%;text-align:left' >END TIME</th>"
            StrHTML = StrHTML & "<th style='width:15%;text-align:left'>NAME OF NURSE</th>"
            StrHTML = StrHTML & "</tr>"
            ' Each report row gives exactly six cells, and a DBNull value still gives an empty
            ' cell so later columns stay under their headers.
            While DR.Read
                StrHTML = StrHTML & "<tr bgcolor='white'>"

                ' CStr turns the raw value into text before encoding, so dates appear in whatever
                ' form the value or the current culture gives them.
                If Not IsDBNull(DR("Date")) Then
                    StrHTML = StrHTML & "<td style='text-align: center;padding-left: 5px;' >" & Server.HtmlEncode(CStr(DR("Date"))) & "</td>"
                Else
                    StrHTML = StrHTML & "<td style='text-align: center;padding-left: 5px;' ></td>"
                End If

                If Not IsDBNull(DR("ItemList")) Then
                    StrHTML = StrHTML & "<td  style='padding-left: 5px;'>" & Server.HtmlEncode(CStr(DR("ItemList"))) & "</td>"
                Else
                    StrHTML = StrHTML & "<td  style='padding-left: 5px;'></td>"
                End If

                If Not IsDBNull(DR("DocName")) Then
                    ' The "Dr." prefix is added only when a doctor name is present; a null name
                    ' gives a blank cell, not a bare "Dr.".
                    StrHTML = StrHTML & "<td style='padding-left: 5px;' >Dr." & Server.HtmlEncode(CStr(DR("DocName"))) & "</td>"
                Else
                    StrHTML = StrHTML & "<td style='padding-left: 5px;' ></td>"
                End If

                If Not IsDBNull(DR("startdate")) Then
                    StrHTML = StrHTML & "<td style='padding-left: 5px;' >" & Server.HtmlEncode(CStr(DR("startdate"))) & "</td>"
                Else
                    StrHTML = StrHTML & "<td style='padding-left: 5px;' ></td>"
                End If

                If Not IsDBNull(DR("enddate")) Then
                    StrHTML = StrHTML & "<td style='padding-left: 5px;' >" & Server.HtmlEncode(CStr(DR("enddate"))) & "</td>"
                Else
                    StrHTML = StrHTML & "<td style='padding-left: 5px;' ></td>"
                End If

                If Not IsDBNull(DR("UserName")) Then
                    StrHTML = StrHTML & "<td style='padding-left: 5px;' >" & Server.HtmlEncode(CStr(DR("UserName"))) & "</td>"
                Else
                    StrHTML = StrHTML & "<td style='padding-left: 5px;' ></td>"
                End If

                StrHTML = StrHTML & "</tr>"
            End While
            StrHTML = StrHTML & "</table>"

            ' The markup is assigned only after the whole table is built, so an exception partway
            ' through never shows half a table.
            Div_Entry.InnerHtml = StrHTML
            Div_Entry.Visible = True
        Catch ex As Exception
            ' The log line records the method name from reflection, the message and the source,
            ' but not the stack trace.
            objLog.SaveTextToFile("InfusionTransfusionSummaryPrint.aspx.vb ; Method Name : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
               ", Exception Name: " & ex.Message & " Exception Source : " & ex.Source, Nothing, "", "")


        End Try

    End Sub
    ''' <summary>
    ''' Builds two blocks: the hospital letterhead with a report title goes into div_patientInfo,
    ''' and the patient detail table goes into divIPPatientInfo.
    ''' </summary>
    Private Sub LoadInPatientInfo()
        Try

            Dim StrHTML As String = ""
            Dim objGenFunction As New GenFunction

            Dim StrHospitalAddress As String = ""
            Dim hospitalName As String = ""

            Dim dtAdmittedPatientDt As New DataTable

            Dim objPatientBLL As New InPatientBLL
            Dim objHospitalBLL As New HospitalBLL
            Dim dtAdmissonsNew As New DataTable

            Dim dtPatInfo As New DataTable

            ' Only the first row of the hospital table is used; with no rows, Rows(0) throws and
            ' neither block is rendered.
            dtAdmissonsNew = objHospitalBLL.RetrieveAsDt()

            hospitalName = dtAdmissonsNew.Rows(0).Item("HospitalName")
            ' Address parts are encoded one by one before joining, because StrHospitalAddress is
            ' later placed into the HTML without further encoding. Null parts are skipped; for
            ' example, Address1 "12 Main St", Address2 null and Address3 "Town" give "12 Main St,
            ' Town".
            If Not IsDBNull(dtAdmissonsNew.Rows(0).Item("HospitalAddress1")) Then
                StrHospitalAddress = Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalAddress1")))
            End If
            If Not IsDBNull(dtAdmissonsNew.Rows(0).Item("HospitalAddress2")) Then
                If StrHospitalAddress.Trim.Length > 0 Then
                    StrHospitalAddress = StrHospitalAddress & ", " & Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalAddress2")))
                Else
                    StrHospitalAddress = Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalAddress2")))
                End If
            End If
            If Not IsDBNull(dtAdmissonsNew.Rows(0).Item("HospitalAddress3")) Then
                If StrHospitalAddress.Trim.Length > 0 Then
                    StrHospitalAddress = StrHospitalAddress & ", " & Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalAddress3")))
                Else
                    StrHospitalAddress = Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalAddress3")))
                End If
            End If

            If Not IsDBNull(dtAdmissonsNew.Rows(0).Item("HospitalAddress4")) Then
                If StrHospitalAddress.Trim.Length > 0 Then
                    StrHospitalAddress = StrHospitalAddress & ", " & Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalAddress4")))
                Else
                    StrHospitalAddress = Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalAddress4")))
                End If
            End If

            ' The phone number starts on a new line after the address; with no address text, the
            ' string begins with the line break itself.
            If Not IsDBNull(dtAdmissonsNew.Rows(0).Item("HospitalPhone")) Then
                If StrHospitalAddress.Trim.Length > 0 Then
                    StrHospitalAddress = StrHospitalAddress & "<br/>Phone : " & Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalPhone")))
                Else
                    StrHospitalAddress = "<br/>Phone: " & Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalPhone")))
                End If
            End If
            ' The email is joined to whatever came before with ", Email : ", or stands alone if
            ' nothing did.
            If Not IsDBNull(dtAdmissonsNew.Rows(0).Item("HospitalEmail")) Then
                If StrHospitalAddress.Trim.Length > 0 Then
                    StrHospitalAddress = StrHospitalAddress & ", Email : " & Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalEmail")))
                Else
                    StrHospitalAddress = "Email : " & Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("HospitalEmail")))
                End If
            End If

            ' The letterhead is a two-cell table holding the fixed logo image and then the
            ' hospital name with the address line, followed by a separate centred title table.
            StrHTML = "<table width='100%' border='0' cellspacing='0' cellpadding='0'>"
            StrHTML = StrHTML & "<tbody><tr>"
            StrHTML = StrHTML & "<td width='8%'>"
            StrHTML = StrHTML & "<img alt=''  src='../img/HospitalLogo.png'  width='74' height='87' data-logo='[DEMO HOSPITAL]'></td>"
            StrHTML = StrHTML & "<td  style='width:92%'>"
            StrHTML = StrHTML & " <h1 style='font-size:20px;'> " & Server.HtmlEncode(hospitalName) & "</h1> "

            StrHTML = StrHTML & " <span style='font-size:14px;'>" & StrHospitalAddress & "</span></td>"


            StrHTML = StrHTML & "</tr>"
            StrHTML = StrHTML & "</tbody></table>"
            StrHTML = StrHTML & " <table width='97%' border='0' class='HeadStyle' cellspacing='0' cellpadding='1' style='margin-top:10px'>"
            StrHTML = StrHTML & " <tr> <td class='HeadStyle' style='text-align:center'>   Infusion / Transfusion Details</td>"
            StrHTML = StrHTML & " </tr> <tr><td></td></tr> </table>"

            ' The letterhead is assigned before the patient table is started, so an error in
            ' patient details still leaves the header on the page.
            div_patientInfo.InnerHtml = StrHTML

            StrHTML = ""
            StrHTML = StrHTML & "<table width='100%' class='CommonTable  TableData'>"
            StrHTML = StrHTML & "<tbody><tr>"
            StrHTML = StrHTML & "<td bgcolor='#F5F5F5' class='style1'>Patient ID</td>"

            ' The admission is resolved as in LoadInfusionTransfusionInfo, but here an empty
            ' admissions list is guarded. In that case no Patient ID value cell is written,
            ' dtPatInfo stays empty and the detail rows below are skipped.
            If Request("IpNo") Is Nothing Then
                dtAdmittedPatientDt = objPatientBLL.GetPatientAdmissonsList(Request("PT_NO"))
                If Not dtAdmittedPatientDt Is Nothing AndAlso dtAdmittedPatientDt.Rows.Count > 0 Then
                    dtPatInfo = objPatientBLL.GetInPatientInfo(dtAdmittedPatientDt.Rows(0).Item("IP_NO").ToString)
                    ' The Patient ID shown comes from the request's Pt_No, not from the database.
                    ' It must be present, or ToString on Nothing throws and the block is only
                    ' logged.
                    StrHTML = StrHTML & "<td><strong>" & Server.HtmlEncode(Request("Pt_No").ToString()) & "</strong></td>"
                End If
            Else
                dtPatInfo = objPatientBLL.GetInPatientInfo(Request.QueryString("IpNo").ToString())
                StrHTML = StrHTML & "<td><strong>" & Server.HtmlEncode(Request("Pt_No").ToString()) & "</strong></td>"
            End If


            ' Every detail row reads row 0 of dtPatInfo, so this guard covers all the reads of
            ' that table below.
            If Not dtPatInfo Is Nothing AndAlso dtPatInfo.Rows.Count > 0 Then
                StrHTML = StrHTML & "<td bgcolor='#F5F5F5'>Gender / Age</td>"
                ' Both Sex and YearAge must be non-null. Any Sex other than "M" shows as "F"; for
                ' example, "M" with ages 34, 2 and 5 gives "M/34 Years, 2 Months, 5 Days".
                If Not IsDBNull(dtPatInfo.Rows(0).Item("Sex")) And Not IsDBNull(dtPatInfo.Rows(0).Item("YearAge")) Then
                    StrHTML = StrHTML & "<td><strong> " & IIf(dtPatInfo.Rows(0).Item("Sex") = "M", "M", "F") & "/" & _
                    dtPatInfo.Rows(0).Item("YearAge").ToString & " Years, " & _
                    dtPatInfo.Rows(0).Item("MonthAge").ToString & " Months, " & _
                    dtPatInfo.Rows(0).Item("DayAge").ToString & " Days" & _
                    "</strong></td>"
                Else
                    StrHTML = StrHTML & "<td><strong></strong></td>"
                End If
                StrHTML = StrHTML & "</tr>"
                StrHTML = StrHTML & "<tr>"
                StrHTML = StrHTML & "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                If Not IsDBNull(dtPatInfo.Rows(0).Item("PatientName")) Then
                    ' The name is converted to proper case before encoding, so names stored in
                    ' capitals print as capitalised words.
                    StrHTML = StrHTML & "<td width='37%'><strong>" & Server.HtmlEncode(StrConv(dtPatInfo.Rows(0).Item("PatientName").ToString(), VbStrConv.ProperCase)) & "</strong></td>"
                Else
                    StrHTML = StrHTML & "<td width='37%'><strong></strong></td>"
                End If
                StrHTML = StrHTML & "<td bgcolor='#F5F5F5'>DOB</td>"

                If Not IsDBNull(dtPatInfo.Rows(0).Item("PTD_DOB")) Then
                    ' The DOB and admit date are formatted through GetDateString with explicit
                    ' day-first patterns; the admit date also carries a 12-hour time with AM/PM.
                    StrHTML = StrHTML & " <td><strong>" & objGenFunction.GetDateString(CDate(dtPatInfo.Rows(0).Item("PTD_DOB")), "dd/MM/yyyy") & "</strong></td>"
                Else
                    StrHTML = StrHTML & " <td><strong></strong></td>"
                End If
                StrHTML = StrHTML & "</tr>"
                StrHTML = StrHTML & " <tr>"
                StrHTML = StrHTML & "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                ' A second GetInPatientInfo call for the same admission supplies the address
                ' columns. The If operator evaluates only the chosen branch, so the admissions
                ' list is indexed only when IpNo is absent, where it was already checked to have
                ' rows.
                dtAdmissonsNew = objPatientBLL.GetInPatientInfo(If(Request("IpNo") Is Nothing, dtAdmittedPatientDt.Rows(0).Item("IP_NO").ToString, Request.QueryString("IpNo").ToString))
                If dtAdmissonsNew.Rows.Count > 0 Then
                    If Not IsDBNull(dtAdmissonsNew.Rows(0).Item("address1")) Then
                        StrHTML = StrHTML & " <td><strong>" & Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("address1"))) & "</strong></td>"
                    Else
                        StrHTML = StrHTML & " <td><strong></strong></td>"
                    End If

                Else
                    StrHTML = StrHTML & " <td><strong></strong></td>"
                End If
                StrHTML = StrHTML & "<td bgcolor='#F5F5F5'>Admit Date</td>"
                If Not IsDBNull(dtPatInfo.Rows(0).Item("AdmitDate")) Then
                    StrHTML = StrHTML & "<td><strong>" & objGenFunction.GetDateString(CDate(dtPatInfo.Rows(0).Item("AdmitDate")), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                Else
                    StrHTML = StrHTML & "<td><strong></strong></td>"
                End If
                StrHTML = StrHTML & "</tr>"
                StrHTML = StrHTML & " <tr>"
                StrHTML = StrHTML & "<td bgcolor='#F5F5F5' class='style1'></td>"
                If dtAdmissonsNew.Rows.Count > 0 Then
                    If Not IsDBNull(dtAdmissonsNew.Rows(0).Item("address2")) Then
                        ' Address line two shows address2 followed by ", address3"; address3
                        ' appears only when address2 is present, for example "Ward Road ,North".
                        StrHTML = StrHTML & "<td><strong>" & Server.HtmlEncode(CStr(dtAdmissonsNew.Rows(0).Item("address2"))) & " "
                        If Not IsDBNull(dtAdmissonsNew.Rows(0).Item("address3")) Then
                            StrHTML = StrHTML & "," & Server.HtmlEncode(CStr(IIf(dtAdmissonsNew.Rows(0).Item("address3") = "", "", dtAdmissonsNew.Rows(0).Item("address3")))) & " </strong></td>"
                        Else
                            StrHTML = StrHTML & "</strong></td>"
                        End If

                    Else
                        StrHTML = StrHTML & "<td><strong></strong></td>"
                    End If

                Else
                    StrHTML = StrHTML & "<td><strong></strong></td>"
                End If
                StrHTML = StrHTML & "<td bgcolor='#F5F5F5'>Bed</td>"

                ' The bed number closes the last detail row, paired with the second address line
                ' in the same row.
                If Not IsDBNull(dtPatInfo.Rows(0).Item("BedNo")) Then
                    StrHTML = StrHTML & " <td><strong>" & Server.HtmlEncode(CStr(dtPatInfo.Rows(0).Item("BedNo"))) & "</strong></td>"
                Else
                    StrHTML = StrHTML & " <td><strong></strong></td>"
                End If

                StrHTML = StrHTML & "</tr>"
                StrHTML = StrHTML & "</tr> </tbody></table>"

            End If
            ' This assignment runs even when no patient row was found, in which case only the
            ' Patient ID label row is emitted.
            divIPPatientInfo.InnerHtml = StrHTML

        Catch ex As Exception
            ' The log entry includes the raw request URL, which records the query string that
            ' chose the patient.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")


        End Try

    End Sub
    ''' <summary>
    ''' The page is built only on the first request; postbacks run none of the builders.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim objGenFunction As New GenFunction
        If Not IsPostBack Then
            ' The session check runs before any patient data is read.
            objGenFunction.CheckSession()
            ' The letterhead and details are built before the entries; the two calls share no
            ' state, only the same request values.
            LoadInPatientInfo()
            LoadInfusionTransfusionInfo()
            ' When CallFrom is "PR", the close button is still sent to the browser but hidden with
            ' an inline display:none style.
            If Request("CallFrom") = "PR" Then
                btnClose.Style.Item("display") = "none"
            End If
        End If


    End Sub
End Class
