Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Datamate.Mediware.CAS.Domain
Imports System.Text
Imports Datamate.Mediware.CAS.Core
Imports System.Linq

Partial Class EMR_IPDischargeSummary
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Serial of the summary picked by LoadDischargeDates: the Ds_slno of the first row it lists.
    ''' LoadDischargeSummary reads this value only when CallFrom is "PrvDisSum". Page_Load calls
    ''' LoadDischargeDates first on that path, so the value is set before it is read. If the date
    ''' list has no rows, it keeps its default of 0.
    ''' </summary>
    Private _Dsslno As Int64
    ''' <summary>
    ''' Admission number that LoadDischargeDates takes from the same first row as _Dsslno.
    ''' LoadDischargeSummary passes it to GetDischargeSummary on the "PrvDisSum" path. It stays
    ''' empty when no discharge dates are returned.
    ''' </summary>
    Private _ipno As String = ""


    ''' <summary>
    ''' Builds the printable view of a saved discharge summary as one HTML string and writes it into
    ''' DivDischarge. The sign-off names go into DivApproved separately. The order is: pick the
    ''' summary keys, fetch the hospital header, apply the access cutoff, then append each section
    ''' in a fixed order. Each section appears only when its data is present. Any exception is
    ''' logged and swallowed, so neither container gets the half-built markup.
    ''' </summary>
    Public Sub LoadDischargeSummary()
        Dim RowNo As Integer
        Dim strReviewType As String
        Dim IPDischargeBLL As New IPDischargeBLL
        Dim dtHosp As New DataTable
        Dim oHospitalBLL As New HospitalBLL
        Dim dtDisSummary As New DataTable
        Dim sHtml As New System.Text.StringBuilder("")
        Dim sAppHtml As New System.Text.StringBuilder("")
        Dim dtpresmedi As New DataTable
        Dim dtOtherAdvice As New DataTable
        Dim dtMedDaysdetl As New DataTable
        Dim oIPDischargeBLL As New IPDischargeBLL
        Dim dtAllergies As New DataTable
        Dim dtsurginfo As New DataTable
        Dim dtDiagnosis As New DataTable
        Dim HasPrescription As Boolean = False
        Dim IsDeath As Boolean = False
        Dim DocName As String = ""
        Dim DietType As Integer
        Dim ReviewDays As String = ""
        Dim oDoctorBLL As New DoctorBLL
        Dim dtDoctorList As New DataTable
        Dim oCriteria As New Criteria
        Dim strDept As String = ""
        Dim strBu As String = ""
        Dim slno As Integer
        Dim bindMulti As Boolean
        Dim Dosage As String
        Dim Frequency As String
        Dim oLabResultBLL As LabResultBLL

        sHtml.Append("")
        sAppHtml.Append("")
        Dim oSettingsBLL As Datamate.Mediware.CAS.Domain.SettingsBLL
        oSettingsBLL = New Datamate.Mediware.CAS.Domain.SettingsBLL
        Dim odocSettings As New DoctorSettingsDto
        Dim oIpBLL As New IPDischargeBLL
        Dim oClinicalParamSettings As New DataTable
        Dim oHospitalSettings As New HospitalSettingsDto
        ' Doctor settings are keyed by the DoCode query value, not by the doctor on the summary
        ' row. Later the EnableTextSelection flag decides which style the outer div gets.
        odocSettings = oSettingsBLL.GetDoctorSettings(Request("DoCode"))

        Try
            ' "PrvDisSum" uses the keys chosen by LoadDischargeDates. Every other caller,
            ' "PrvDisSumD" included, passes the IpNo and DsSlno query values. Val turns a missing
            ' or non-numeric serial into 0.
            If Request("CallFrom") = "PrvDisSum" Then
                dtDisSummary = IPDischargeBLL.GetDischargeSummary(Request("PT_NO"), _ipno, Val(_Dsslno), False)
            Else
                dtDisSummary = IPDischargeBLL.GetDischargeSummary(Request("PT_NO"), Request("IpNo"), Val(Request("DsSlno")), False)
            End If

            ' The hospital header is looked up by the summary's DSC_MHCODE when a summary row
            ' exists, and with the parameterless overload otherwise. Both paths read row 0 below,
            ' so an empty hospital table throws and ends in the catch block.
            If dtDisSummary.Rows.Count > 0 Then
                dtHosp = oHospitalBLL.RetrieveAsDt(oCriteria, dtDisSummary.Rows(0)("DSC_MHCODE").ToString())
            Else
                dtHosp = oHospitalBLL.RetrieveAsDt()
            End If

            ' strDept carries the hospital name into the first header cell. strBu collects the
            ' address, phone and email for the second header cell.
            strDept = dtHosp.Rows(0)("HospitalName")
            ' Each non-null address part is joined with ", ", but only when strBu already holds
            ' text, so skipped parts leave no stray separators. Example: Address1 "A", Address2
            ' null and Address3 "B" give "A, B".
            If Not IsDBNull(dtHosp.Rows(0)("HospitalAddress1")) Then
                strBu = dtHosp.Rows(0)("HospitalAddress1")
            End If
            If Not IsDBNull(dtHosp.Rows(0)("HospitalAddress2")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & ", " & dtHosp.Rows(0)("HospitalAddress2")
                Else
                    strBu = dtHosp.Rows(0)("HospitalAddress2")
                End If
            End If
            If Not IsDBNull(dtHosp.Rows(0)("HospitalAddress3")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & ", " & dtHosp.Rows(0)("HospitalAddress3")
                Else
                    strBu = dtHosp.Rows(0)("HospitalAddress3")
                End If
            End If
            If Not IsDBNull(dtHosp.Rows(0)("HospitalAddress4")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & ", " & dtHosp.Rows(0)("HospitalAddress4")
                Else
                    strBu = dtHosp.Rows(0)("HospitalAddress4")
                End If
            End If
            ' The phone follows a line break so it starts a new line in the header cell. When no
            ' address text came before it, strBu begins with that break.
            If Not IsDBNull(dtHosp.Rows(0)("HospitalPhone")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & "<br/>Phone : " & dtHosp.Rows(0)("HospitalPhone")
                Else
                    strBu = "<br/>Phone: " & dtHosp.Rows(0)("HospitalPhone")
                End If
            End If
            ' The email joins the phone line after ", Email : ". With no earlier text, it stands
            ' alone with an "Email : " label.
            If Not IsDBNull(dtHosp.Rows(0)("HospitalEmail")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & ", Email : " & dtHosp.Rows(0)("HospitalEmail")
                Else
                    strBu = "Email : " & dtHosp.Rows(0)("HospitalEmail")
                End If
            End If

            ' Hospital settings supply the access cutoff date. In VB, comparing with Nothing
            ' compares with the type's default value, so a cutoff left at its default skips the
            ' whole access check.
            oHospitalSettings = oSettingsBLL.GetHospitalSettings()
            If dtDisSummary.Rows.Count > 0 Then
                If oHospitalSettings.dDsAccessFrom <> Nothing Then
                    Dim dtMenu As New DataTable
                    Dim MenuBll As New MenuBLL
                    Dim IsAccess As Boolean = False
                    ' The menu rights for the session user are fetched for the "DS" menu. Holding
                    ' the item whose CMENU_UNIQUEID is 'ALLOW_ACCESS_SUMMARY' grants access to
                    ' summaries that fall before the cutoff.
                    dtMenu = MenuBll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "DS", "S", "")

                    If dtMenu.Rows.Count > 0 Then
                        If dtMenu.Select("CMENU_UNIQUEID='ALLOW_ACCESS_SUMMARY'", "").Length > 0 Then
                            IsAccess = True
                        End If
                    End If
                    ' Two fixed session user names, or the menu right found above, take the empty
                    ' Then branch and skip the date check. Or is used rather than OrElse, so all
                    ' three tests are evaluated.
                    If (HttpContext.Current.Session("USERNAME") = "NORTENIX" Or HttpContext.Current.Session("USERNAME") = "SUPERVISOR" Or IsAccess) Then

                    Else
                        ' An admission dated before the cutoff is blocked. Example: with a cutoff
                        ' of 01/04 and an IPD_DATE of 15/03, the print icon and tools are hidden
                        ' and a "No Rights" message replaces the content. Exit Sub then leaves
                        ' before DivApproved is filled.
                        If dtDisSummary.Rows(0)("IPD_DATE") < oHospitalSettings.dDsAccessFrom Then
                            Me.imgPrint.Visible = False
                            RunScript("$('#divTools1').hide();$('.cssNoContent').show();", True)
                            Me.DivDischarge.InnerHtml = "<div class='cssNoContent'>No Rights to access Discharge summary</div>"
                            Exit Sub
                        End If
                    End If
                End If

                ' The summary serial is kept in a hidden field for client-side use. It comes from
                ' the returned row, so it can differ from the DsSlno in the query string.
                Me.hdnDsslno.Value = Val(dtDisSummary.Rows(0)("Ds_slno").ToString())

                ' oCriteria was already passed, still empty, to the hospital lookup. Here it gains
                ' the DoCode filter for the summary's doctor. Row 0 of the doctor result is read
                ' at the department heading, so an unknown doctor code throws.
                oCriteria.Add("DoCode", "=", dtDisSummary.Rows(0)("do_code").ToString(), "")
                dtDoctorList = oDoctorBLL.RetrieveAsDt(oCriteria, dtDisSummary.Rows(0)("DSC_MHCODE").ToString())

                ' A DBNull DEATHDATE turns into an empty string, so IsDeath is set only when a
                ' death date is stored. The flag chooses the title below.
                If dtDisSummary.Rows(0)("DEATHDATE").ToString() <> "" Then
                    IsDeath = True
                End If

                ' With text selection enabled, the outer div gets the WebKit user-select:text
                ' style. It is closed by the last AppendLine before the containers are assigned.
                If odocSettings.EnableTextSelection Then
                    sHtml.AppendLine("<div id='DivDischargeSub' Style='height: 96%;width=100%;padding:4px;-webkit-user-select:text;'>")
                Else
                    sHtml.AppendLine("<div id='DivDischargeSub' Style='height: 96%;width=100%;padding:4px;'>")
                End If
                sHtml.AppendLine("<table class='TableData FS11'  id='TblLogo'  width='10%'  style='float: left'>")
                sHtml.AppendLine("<tr style='height:30px;font-size: 23px;'>")
                sHtml.AppendLine("<th width='8%'>")
                sHtml.AppendLine("<img alt='' style='padding-right: 10px;' src='../img/HospitalLogo.png' width='74' height='87' data-logo='[DEMO HOSPITAL]' >")
                sHtml.AppendLine("</th>")
                sHtml.AppendLine("</tr>")
                sHtml.AppendLine("</table>")
                sHtml.AppendLine("<table class='TableData FS11'  id='TblHosp'  width='84%' style='float: right' >")
                sHtml.AppendLine("<tr style='height:30px;font-size: 23px;'>")
                sHtml.AppendLine("<th style='text-align:left;' >" + strDept + "</th>")
                sHtml.AppendLine("</tr>")
                sHtml.AppendLine("<tr style='height:30px;font-size: 15px;'>")
                sHtml.AppendLine("<th style='text-align:left;'>" + strBu + "</th>")
                sHtml.AppendLine("</tr>")
                sHtml.AppendLine("</table>")
                sHtml.AppendLine("<table width='100%' border='0' class='HeadStyle' cellspacing='0' cellpadding='1'> <tbody>")
                sHtml.AppendLine("<tr >")
                ' The title has a fixed priority: a death date gives DEATH SUMMARY; otherwise a
                ' non-empty Tr_slno or cv_slno gives TREATMENT SUMMARY; otherwise DISCHARGE
                ' SUMMARY.
                If IsDeath Then
                    sHtml.AppendLine("<th style='text-align:center;font-size: medium;' colspan='6'>DEATH SUMMARY</th>")
                ElseIf dtDisSummary.Rows(0)("Tr_slno").ToString() <> "" Or dtDisSummary.Rows(0)("cv_slno").ToString() <> "" Then
                    sHtml.AppendLine("<th style='text-align:center;font-size: medium;' colspan='6'>TREATMENT SUMMARY</th>")
                Else
                    sHtml.AppendLine("<th style='text-align:center;font-size: medium;background-color: rgb(39, 147, 246);' colspan='6'>DISCHARGE SUMMARY</th>")
                End If
                sHtml.AppendLine("</tr>")
                sHtml.AppendLine("</tbody></table>")
                sHtml.AppendLine("<table class='TableData FS11'  id='TblDisSummary'  width='100%' >")

                ' A department's own print heading, when set, replaces the default "DEPARTMENT OF"
                ' plus DPC_DESC text.
                If dtDoctorList.Rows(0)("dpc_HeadDisSummprint").ToString() <> "" Then
                    sHtml.AppendLine("<tr style='height:25px'>")
                    sHtml.AppendLine("<th class='depthead' colspan='6' style='text-align:center'>" + dtDoctorList.Rows(0)("dpc_HeadDisSummprint").ToString() + "</th>")
                    sHtml.AppendLine("</tr>")
                Else
                    sHtml.AppendLine("<tr style='height:25px'>")
                    sHtml.AppendLine("<th class='depthead' colspan='6'>DEPARTMENT OF " + dtDoctorList.Rows(0)("DPC_DESC").ToString() + "</th>")
                    sHtml.AppendLine("</tr>")
                End If
                sHtml.AppendLine("</table>")

                'Doctor Details
                dtDoctorList = IPDischargeBLL.LoadDepartmentDoctors(Val(dtDisSummary.Rows(0)("Ds_slno").ToString()), Request("IpNo"), "N")

                ' dtDoctorList now holds the department doctors loaded just above, which were
                ' fetched with the IpNo query value and the "N" flag. The rows are split into a
                ' left and a right column by the leftright field.
                If dtDoctorList.Rows.Count > 0 Then
                    sHtml.AppendLine("<table   id='TblDoctor' width='50%' style='float: left' >")
                    sHtml.AppendLine("<tr style='height:20px'><td></td>")
                    sHtml.AppendLine("</tr>")
                    ' A main doctor's specialty and name are printed only when MainDoc_Name
                    ' differs from the previous row, so consecutive rows are grouped under one
                    ' heading. Example: rows (X, assistant X), (X, assistant Y), (Z, assistant Z)
                    ' print heading X, assistant Y, then heading Z. The grouping relies on the row
                    ' order of the result.
                    For Each row As DataRow In dtDoctorList.Select("leftright='LEFT'")
                        If DocName <> row("MainDoc_Name") Then
                            sHtml.AppendLine("<tr style='height:20px'>")
                            sHtml.AppendLine("<th style='width:30%;text-align:left;'><u>" & row("Spc_desc") & " </u></th>")
                            sHtml.AppendLine("</tr>")
                            sHtml.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & row("MainDoc_Name") & " " & row("Doc_Qual") & " </b></td></tr>")
                        End If
                        ' An assistant line appears only when the assistant differs from the main
                        ' doctor. It shows the row's Doc_Qual, the same field used for the main
                        ' doctor.
                        If row("ASSTDOC_NAME") <> row("MainDoc_Name") Then
                            sHtml.AppendLine("<tr style='height:20px'>")
                            sHtml.AppendLine("<td style='width:30%;text-align:left;'>Dr. " & row("ASSTDOC_NAME") & " " & row("Doc_Qual") & " </td>")
                            sHtml.AppendLine("</tr>")
                        End If
                        DocName = row("MainDoc_Name")
                    Next
                    sHtml.AppendLine("</table>")

                    sHtml.AppendLine("<table   id='TblDoctorRight'  width='50%'  style='float: right'>")
                    sHtml.AppendLine("<tr style='height:20px'><td></td>")
                    sHtml.AppendLine("</tr>")
                    ' DocName is reset so the right column starts a new grouping. Without the
                    ' reset, a first RIGHT row whose main doctor matched the last LEFT row would
                    ' lose its heading.
                    DocName = ""
                    For Each row As DataRow In dtDoctorList.Select("leftright='RIGHT'")
                        If DocName <> row("MainDoc_Name") Then
                            sHtml.AppendLine("<tr style='height:20px'>")
                            sHtml.AppendLine("<th style='width:30%;text-align:left;'><u>" & row("Spc_desc") & " </u></th>")
                            sHtml.AppendLine("</tr>")
                            sHtml.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & row("MainDoc_Name") & " " & row("Doc_Qual") & " </b></td></tr>")
                        End If
                        If row("ASSTDOC_NAME") <> row("MainDoc_Name") Then
                            sHtml.AppendLine("<tr style='height:20px'>")
                            sHtml.AppendLine("<td style='width:30%;text-align:left;'>Dr. " & row("ASSTDOC_NAME") & " " & row("Doc_Qual") & " </td>")
                            sHtml.AppendLine("</tr>")
                        End If
                        DocName = row("MainDoc_Name")
                    Next
                    sHtml.AppendLine("</table>")

                    ' A thin bottom border separates the two floating doctor columns from the
                    ' patient header.
                    sHtml.AppendLine("<Table id='TableLine' width='100%'>")
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td style='width:30%;border-bottom:1px solid rgb(231, 231, 231);'> </td>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</table>")
                End If

                'Patient Header (Patient Name,Gender,Age,Admit date,Discharge date)

                If Not IsDBNull(dtDisSummary.Rows(0)("DEATHDATE")) Then
                    ' Passing the death date makes GenerateIpPatientInfo add a Death Date row and
                    ' move the second address line into it.
                    sHtml.AppendLine(GenerateIpPatientInfo(dtDisSummary.Rows(0)("DEATHDATE")))
                Else
                    sHtml.AppendLine(GenerateIpPatientInfo())
                End If

                'Vitals
                If Not IsDBNull(dtDisSummary.Rows(0)("sbp")) Or Not IsDBNull(dtDisSummary.Rows(0)("dbp")) Or Not IsDBNull(dtDisSummary.Rows(0)("weight")) Or Not IsDBNull(dtDisSummary.Rows(0)("HC")) Then
                    ' A null vital becomes 0. Zero therefore counts as "not recorded", and the
                    ' vitals table is built only when at least one value is non-zero.
                    Dim SystolicBP As Double = IIf(IsDBNull(dtDisSummary.Rows(0)("sbp")) = False, dtDisSummary.Rows(0)("sbp"), 0)
                    Dim DiastolicBP As Double = IIf(IsDBNull(dtDisSummary.Rows(0)("dbp")) = False, dtDisSummary.Rows(0)("dbp"), 0)
                    Dim Weight As Double = IIf(IsDBNull(dtDisSummary.Rows(0)("weight")) = False, dtDisSummary.Rows(0)("weight"), 0)
                    Dim HC As Double = IIf(IsDBNull(dtDisSummary.Rows(0)("HC")) = False, dtDisSummary.Rows(0)("HC"), 0)

                    If SystolicBP <> 0 Or DiastolicBP <> 0 Or Weight <> 0 Or HC <> 0 Then
                        sHtml.AppendLine("<table style='border: 1px solid rgb(218, 218, 218);' border='0'  id='TblVital'  width='100%' cellpadding='2' cellspacing='5'>")
                        sHtml.AppendLine("<tr style='height:20px'>")
                        ' BP appears when either pressure is non-zero. Weight and HC each show
                        ' only when non-zero. The printed text is the raw column value with its
                        ' unit.
                        If SystolicBP <> 0 Or DiastolicBP <> 0 Then
                            sHtml.AppendLine("<td>BP</td>")
                            sHtml.AppendLine("<td style='width:2%;'>:</td>")
                            sHtml.AppendLine("<td>" + dtDisSummary.Rows(0)("sbp").ToString() + " / " + dtDisSummary.Rows(0)("dbp").ToString() + " mm Hg</td>")
                        End If
                        If Weight <> 0 Then
                            sHtml.AppendLine("<td>Weight</td>")
                            sHtml.AppendLine("<td style='width:2%;'>:</td>")
                            sHtml.AppendLine("<td>" + dtDisSummary.Rows(0)("weight").ToString() + " Kg</td>")
                        End If
                        If HC <> 0 Then
                            sHtml.AppendLine("<td>HC</td>")
                            sHtml.AppendLine("<td style='width:2%;'>:</td>")
                            sHtml.AppendLine("<td>" + dtDisSummary.Rows(0)("HC").ToString() + " cm</td>")
                        End If
                        sHtml.AppendLine("</tr>")
                        sHtml.AppendLine("</table>")
                    End If
                End If


                'DIAGNOSIS
                dtDiagnosis = IPDischargeBLL.LoadDischargeDiagnosis(dtDisSummary.Rows(0)("pt_no").ToString(), Val(dtDisSummary.Rows(0)("Ds_slno").ToString()), "")
                ' The diagnosis table id TblData is opened in both branches. The Other Diagnosis
                ' rows that follow, and the closing tag after them, need it open even when there
                ' are no coded diagnoses.
                If dtDiagnosis.Rows.Count > 0 Then
                    sHtml.AppendLine("<table border='0' id='TblData'  width='100%' cellpadding='2' cellspacing='5'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Final Diagnosis</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr><td>")

                    ' The IP view lists each diagnosis as "code - description" in an article. Rows
                    ' whose odn_report is 1 get a bold "? " prefix.
                    If Request("OPIP") <> "" AndAlso Request("OPIP") = "IP" Then
                        sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td>")
                        For Each row As DataRow In dtDiagnosis.Rows
                            sHtml.AppendLine("<article>")
                            If row("odn_report") = 1 Then
                                sHtml.AppendLine("<b>? ")
                            End If
                            sHtml.AppendLine(row("ICD_CODE") & " - " & row("ICC_DESC") & " </b></article>")
                        Next
                        sHtml.AppendLine("<td>")
                        sHtml.AppendLine("</tr>")
                        sHtml.AppendLine("</Table>")
                    Else
                        ' Other callers get a numbered table. slno restarts at 0 and counts up
                        ' with each diagnosis row.
                        sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableHead'>Sl#</td>")
                        sHtml.AppendLine("<td class='TableHead'>Diagnosis Name</td>")
                        sHtml.AppendLine("<td class='TableHead'>ICD</td>")
                        slno = 0

                        sHtml.AppendLine("</tr>")
                        For Each row As DataRow In dtDiagnosis.Rows
                            slno += 1
                            sHtml.AppendLine("<tr>")
                            sHtml.AppendLine("<td class='TableData'>" & slno & "</td>")
                            sHtml.AppendLine("<td class='TableData'>" & row("ICC_DESC"))
                            sHtml.AppendLine("</td>")
                            sHtml.AppendLine("<td class='TableData'>")
                            sHtml.AppendLine("<b>" & row("ICD_CODE") & "</td>")
                            sHtml.AppendLine("</tr>")
                        Next

                        sHtml.AppendLine("</table>")
                    End If
                    sHtml.AppendLine("</td></tr>")
                Else
                    sHtml.AppendLine("<table border='0' id='TblData'  width='100%' cellpadding='2' cellspacing='5'>")
                End If

                ' Free-text other diagnosis is HTML-encoded, and pre-wrap keeps its line breaks.
                If Not IsDBNull(dtDisSummary.Rows(0)("dsc_diagnosis")) Then
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td>")
                    sHtml.AppendLine("<div class='SubText' style='font-weight: bold;'>Other Diagnosis</div>")
                    sHtml.AppendLine("</td>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("dsc_diagnosis").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If
                sHtml.AppendLine("</Table>")

                'CAUSE OF DEATH
                If dtDisSummary.Rows(0)("DRC_Type").ToString().Trim <> "" And dtDisSummary.Rows(0)("DEATHDATE").ToString <> "" Then
                    ' Cause of death appears only when both a DRC_Type text and a death date are
                    ' present.
                    sHtml.AppendLine("<table border='0' id='TblCauseDeath'  width='100%' cellpadding='2' cellspacing='5'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Cause of death</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:left;white-space:pre-wrap;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("DRC_Type").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</table>")
                End If
                'FOLLOWUP
                If Not IsDBNull(dtDisSummary.Rows(0)("review_remarks")) Then
                    ' Follow-up remarks are shown HTML-encoded whenever the column is not null,
                    ' even if the text is empty.
                    sHtml.AppendLine("<table border='0' id='TblFollowup'  width='100%' cellpadding='2' cellspacing='5'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>FOLLOW UP</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:left;white-space:pre-wrap;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("review_remarks").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</table>")
                End If
                'ALLERGIES
                If dtDisSummary.Rows(0)("pt_no").ToString().Trim <> "" Then
                    ' Allergies are loaded by the patient number on the summary row. When that is
                    ' blank, dtAllergies stays the empty table from its declaration and the
                    ' section is skipped.
                    dtAllergies = IPDischargeBLL.LoadDischargeAllergies(dtDisSummary.Rows(0)("pt_no").ToString())
                End If

                If dtAllergies.Rows.Count > 0 Then
                    If dtAllergies.Rows.Count > 0 Then
                        sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                        sHtml.AppendLine("<tr style='height:20px'>")
                        sHtml.AppendLine("<th colspan='2' Class='DisHead'>Allergies</th>")
                        sHtml.AppendLine("</tr>")
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableHead'>Sl#</td>")
                        sHtml.AppendLine("<td class='TableHead'>Medicine</td>")
                        sHtml.AppendLine("</tr>")
                    End If
                    ' RowNo gives the serial numbers. It starts at 0 because it was never assigned
                    ' before, and later sections set it back to 0 before they count again.
                    For Each row As DataRow In dtAllergies.Rows
                        RowNo += 1
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableData'>" & RowNo & "</td>")
                        ' The medicine name is converted to proper case with StrConv and a null
                        ' shows as blank. The name is not HTML-encoded.
                        sHtml.AppendLine("<td class='TableData'> " + StrConv(IIf(IsDBNull(row("Meddesc")), "", row("Meddesc")), VbStrConv.ProperCase) + "</td>")
                        sHtml.AppendLine("</tr>")
                    Next
                    sHtml.AppendLine("</Table>")
                End If

                'SURGICAL DETAILS
                If Val(dtDisSummary.Rows(0)("ds_slno").ToString()) > 0 Then
                    ' The short surgery list is loaded only for a positive summary serial.
                    ' Otherwise dtsurginfo stays empty and the section is skipped.
                    dtsurginfo = IPDischargeBLL.LoadDischargeSurgery(Val(dtDisSummary.Rows(0)("ds_slno").ToString()))
                End If
                ' Numbering restarts, so the surgery rows count from 1 and do not continue the
                ' allergy serials.
                RowNo = 0
                If dtsurginfo.Rows.Count > 0 Then
                    If dtsurginfo.Rows.Count > 0 Then
                        sHtml.AppendLine("<table class='TableData FS11' style='width:100%;'>")
                        sHtml.AppendLine("<tr style='height:20px'>")
                        sHtml.AppendLine("<th colspan='3' Class='DisHead'>Surgery Details</th>")
                        sHtml.AppendLine("</tr>")
                        sHtml.AppendLine("</table>")
                        sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableHead'>Sl#</td>")
                        sHtml.AppendLine("<td class='TableHead'>Surgery Date</td>")
                        sHtml.AppendLine("<td class='TableHead'>Surgery Name</td>")
                        sHtml.AppendLine("</tr>")
                    End If
                    For Each row As DataRow In dtsurginfo.Rows
                        RowNo += 1
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableData'>" & RowNo & "</td>")
                        If Not IsDBNull(row("SURGDATE")) Then
                            ' Surgery dates use dd/MM/yyyy with the invariant culture, so the
                            ' output does not depend on the server locale. A null date writes a
                            ' cell holding one double-quote character, because "" inside the
                            ' literal is an escaped quote.
                            sHtml.AppendLine("<td class='TableData'> " + CDate(row("SURGDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "</td>")
                        Else
                            sHtml.AppendLine("<td class='TableData'> """ + "</td>")
                        End If

                        sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("SURGERY")), "", row("SURGERY")) & "</td>")
                        sHtml.AppendLine("</tr>")
                    Next
                    sHtml.AppendLine("</Table>")
                End If
                ' TblHistory is opened even when none of the narrative fields below has text. In
                ' that case an empty table is emitted and then closed.
                sHtml.AppendLine("<table border='0' id='TblHistory'  width='100%' cellpadding='2' cellspacing='5'>")
                'HISTORY

                If dtDisSummary.Rows(0)("presentill").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>History of present illness</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    ' Each narrative field is shown when its trimmed text is non-empty. It is
                    ' HTML-encoded, and pre-wrap keeps the line breaks that were typed.
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("presentill").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If
                If dtDisSummary.Rows(0)("pastmedhist").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Past medical history</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("pastmedhist").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If
                If dtDisSummary.Rows(0)("riskfactors").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Risk factors</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("riskfactors").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If

                If dtDisSummary.Rows(0)("dsc_clinicalsummary").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Clinical summary</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("dsc_clinicalsummary").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If

                If dtDisSummary.Rows(0)("dsc_clinical").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>History And Examination</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("dsc_clinical").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If
                If dtDisSummary.Rows(0)("xrayfind").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Clinical Examination</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("xrayfind").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If
                ' The suture removal date is first checked as non-empty text, then converted with
                ' CDate. It is shown as day/month/year with a 12-hour time and AM/PM.
                If dtDisSummary.Rows(0)("SUTURERMDATE").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Stature to be removed on</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + CDate(dtDisSummary.Rows(0)("SUTURERMDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If
                If dtDisSummary.Rows(0)("PLASTERRMDATE").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Plaster to be removed on</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + CDate(dtDisSummary.Rows(0)("PLASTERRMDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If
                If dtDisSummary.Rows(0)("discussion").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Discussion</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("discussion").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If
                sHtml.AppendLine("</Table>")

                'SURGICAL DETAILS
                If Val(dtDisSummary.Rows(0)("ds_slno").ToString()) > 0 Then
                    ' dtsurginfo is reused for the detailed surgical rows. Both surgery loads
                    ' share the same serial guard, so when the guard fails the table is still the
                    ' empty one from its declaration.
                    dtsurginfo = IPDischargeBLL.LoadDischargeSurgicalDetails(Val(dtDisSummary.Rows(0)("ds_slno").ToString()))
                End If
                ' Numbering restarts for the detailed surgical table, which has seven columns.
                RowNo = 0
                If dtsurginfo.Rows.Count > 0 Then
                    If dtsurginfo.Rows.Count > 0 Then
                        sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                        sHtml.AppendLine("<tr style='height:20px'>")
                        sHtml.AppendLine("<th colspan='7' Class='DisHead'>Surgical Details</th>")
                        sHtml.AppendLine("</tr>")
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableHead'>Sl#</td>")
                        sHtml.AppendLine("<td class='TableHead'>Surgery Date</td>")
                        sHtml.AppendLine("<td class='TableHead'>Speciality</td>")
                        sHtml.AppendLine("<td class='TableHead'>Surgery Name</td>")
                        sHtml.AppendLine("<td class='TableHead'>Operative findings</td>")
                        sHtml.AppendLine("<td class='TableHead'>Description</td>")
                        sHtml.AppendLine("<td class='TableHead'>Post Operative diagnosis</td>")
                        sHtml.AppendLine("</tr>")
                    End If
                    For Each row As DataRow In dtsurginfo.Rows
                        RowNo += 1
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableData'>" & RowNo & "</td>")
                        If Not IsDBNull(row("SURGDATE")) Then
                            sHtml.AppendLine("<td class='TableData'> " + CDate(row("SURGDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "</td>")
                        Else
                            sHtml.AppendLine("<td class='TableData'> """ + "</td>")
                        End If
                        ' Each detail column shows blank for null. The text is written as stored,
                        ' without HTML encoding.
                        sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("SPECIALITY")), "", row("SPECIALITY")) & "</td>")
                        sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("SURGNAME")), "", row("SURGNAME")) & "</td>")
                        sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("OPERFINDINGS")), "", row("OPERFINDINGS")) & "</td>")
                        sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("DESCRIPTION")), "", row("DESCRIPTION")) & "</td>")
                        sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("POSTOPERDIAGN")), "", row("POSTOPERDIAGN")) & "</td>")
                        sHtml.AppendLine("</tr>")
                    Next
                    sHtml.AppendLine("</Table>")
                End If

                'COURSE IN HOSPITAL

                sHtml.AppendLine("<table border='0' id='TblCourse'  width='100%' cellpadding='2' cellspacing='5'>")
                ' TblCourse is opened unconditionally and gathers course, treatment, operative and
                ' discharge-condition text. Only non-empty fields add rows.
                If dtDisSummary.Rows(0)("dsc_course").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Course in Hospital</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("dsc_course").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If

                'TREATMENT
                If dtDisSummary.Rows(0)("treatment").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Treatment</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("treatment").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If

                If dtDisSummary.Rows(0)("DSC_PREOPERATIVE").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Pre Operative course and treatment</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("DSC_PREOPERATIVE").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If

                If dtDisSummary.Rows(0)("DSC_POSTOPCOURSE").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Post OP course</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("DSC_POSTOPCOURSE").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If

                If dtDisSummary.Rows(0)("opnnotes").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Operative findings</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("opnnotes").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If

                If dtDisSummary.Rows(0)("DSC_OPERPROCD").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Operative Procedure</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("DSC_OPERPROCD").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If

                If dtDisSummary.Rows(0)("DSC_DISCHARGECONDITION").ToString().Trim <> "" Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Discharge condition</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("DSC_DISCHARGECONDITION").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                End If

                sHtml.AppendLine("</Table>")

                'ORDER PRESCRIPTION
                If Val(dtDisSummary.Rows(0)("ds_slno").ToString()) > 0 Then
                    ' The prescription, the other-advice rows and the multi-dose details load
                    ' together under one guard. The multi-dose lookup uses the "ipno" query value,
                    ' while the others use only the summary serial.
                    dtpresmedi = IPDischargeBLL.LoadDischargePrescription(Val(dtDisSummary.Rows(0)("ds_slno").ToString()))
                    dtOtherAdvice = IPDischargeBLL.LoadDischargeOtherAdvice(Val(dtDisSummary.Rows(0)("ds_slno").ToString()))
                    dtMedDaysdetl = oIPDischargeBLL.GetDischargeMedicineMultiDosageDt(Request("ipno"), Val(dtDisSummary.Rows(0)("ds_slno").ToString()), "")
                End If
                ' Numbering restarts for the prescription table.
                RowNo = 0


                If dtpresmedi.Rows.Count > 0 Then
                    If dtpresmedi.Rows.Count > 0 Then
                        sHtml.AppendLine("<table class='TableData FS11' style='width:100%;'>")
                        sHtml.AppendLine("<tr style='height:20px'>")
                        sHtml.AppendLine("<th Class='DisHead'>Advice on Discharge</th>")
                        sHtml.AppendLine("</tr>")
                        sHtml.AppendLine("</Table>")
                        sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableHead'>Sl#</td>")
                        sHtml.AppendLine("<td class='TableHead'>Medicine</td>")
                        sHtml.AppendLine("<td class='TableHead'>Dosage</td>")
                        sHtml.AppendLine("<td class='TableHead'>Frequency</td>")
                        sHtml.AppendLine("<td class='TableHead'>Days</td>")
                        sHtml.AppendLine("<td class='TableHead'>Remarks</td>")
                        sHtml.AppendLine("</tr>")
                    End If
                    For Each row As DataRow In dtpresmedi.Rows
                        RowNo += 1
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableData'>" & RowNo & "</td>")
                        ' The medicine cell shows the brand name followed by DSC_MEDICINE in
                        ' brackets, both in proper case.
                        sHtml.AppendLine("<td class='TableData'>" + StrConv(row("Brand_Name"), VbStrConv.ProperCase) + " (" + StrConv(row("DSC_MEDICINE"), VbStrConv.ProperCase) + ")</td>")
                        ' For a multi-dose item, the matching detail rows are found by ItemCode,
                        ' and each dose and frequency is stacked with line breaks. Example: doses
                        ' 1 and 0.5 with UomAlias "Tab" give "1Tab" over "0.5Tab". If any dose is
                        ' 0 or below, bindMulti is false and the single vsn_qty is shown instead.
                        ' The stacked frequencies are still printed.
                        If row("MultiDoseMark") = "Y" Then
                            Dim detaildrs() As DataRow
                            ' The Select filter is built by concatenating the ItemCode inside
                            ' single quotes. It matches only detail rows whose ItemCode equals
                            ' this prescription row's.
                            detaildrs = dtMedDaysdetl.Select("ItemCode='" & row("ItemCode") & "'", "")
                            Dosage = ""
                            Frequency = ""
                            bindMulti = True
                            For Each row1 As DataRow In detaildrs
                                Frequency = Frequency & row1("itemmultifreq") & "  " & row1("itemmultiperiod") & "" & row1("itemmultiperioddays") & "</br>"
                                If Val(row1("itemmultidose")) <= 0 Then
                                    bindMulti = False
                                End If
                                Dosage = Dosage & row1("itemmultidose") & row("UomAlias") & "</br>"
                            Next
                            If bindMulti Then
                                sHtml.AppendLine("<td class='TableData'> " + Dosage + "</td>")
                            Else
                                sHtml.AppendLine("<td class='TableData'> " & Val(row("vsn_qty")) & row("UomAlias") & "</td>")
                            End If
                            sHtml.AppendLine("<td class='TableData'> " + Frequency + "</td>")
                        Else
                            ' A single-dose item shows its quantity with the unit, for example
                            ' "2Tab". The frequency comes from DSC_ALIAS in proper case.
                            sHtml.AppendLine("<td class='TableData'> " & Val(row("vsn_qty")) & row("UomAlias") & "</td>")
                            sHtml.AppendLine("<td class='TableData'> " + StrConv(IIf(IsDBNull(row("DSC_ALIAS")), "", row("DSC_ALIAS")), VbStrConv.ProperCase) + "</td>")
                        End If

                        sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("DSN_DAYS")), "", row("DSN_DAYS")) & "</td>")
                        sHtml.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(row("Remarks")), "", row("Remarks")).ToString()) & "</td>")
                        sHtml.AppendLine("</tr>")
                        ' HasPrescription records that at least one medicine row was printed. The
                        ' free-text advice block below then leaves out its own "Advice On
                        ' Discharge" heading.
                        HasPrescription = True
                    Next
                    sHtml.AppendLine("</Table>")
                End If

                RowNo = 0
                ' Other-advice rows print a serial, the OTHER_MED text and the OTHER_REM text,
                ' both HTML-encoded. The header row is left empty.
                If dtOtherAdvice.Rows.Count > 0 Then
                    sHtml.AppendLine("<table class='TableData FS11' style='width:100%;'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Other Advice on Discharge</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                    sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("</tr>")
                    For Each row As DataRow In dtOtherAdvice.Rows
                        RowNo += 1
                        sHtml.AppendLine("<tr>")
                        sHtml.AppendLine("<td class='TableData'>" & RowNo & "</td>")
                        sHtml.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(row("OTHER_MED")), "", row("OTHER_MED")).ToString()) & "</td>")
                        sHtml.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(row("OTHER_REM")), "", row("OTHER_REM")).ToString()) & "</td>")
                        sHtml.AppendLine("</tr>")
                    Next
                    sHtml.AppendLine("</Table>")
                End If

                ' Free-text advice is always shown when present. Its heading is added only when no
                ' prescription table supplied one.
                If dtDisSummary.Rows(0)("Dsc_advice").ToString().Trim <> "" Then
                    sHtml.AppendLine("<table border='0' id='TblOtherAdvice'  width='100%' cellpadding='2' cellspacing='5'>")
                    If HasPrescription = False Then
                        sHtml.AppendLine("<tr style='height:20px'>")
                        sHtml.AppendLine("<th Class='DisHead' colspan='5'>Advice On Discharge</th>")
                        sHtml.AppendLine("</tr>")
                    End If
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("Dsc_advice").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                End If

                ' The emergency phone comes from the first row of the clinical parameter settings.
                ' It is shown only when that table has at least one row.
                oClinicalParamSettings = oIpBLL.GetClinicalParamSettings()
                If oClinicalParamSettings.Rows.Count <> 0 Then
                    sHtml.AppendLine("<table class='TableData FS11' style='width:100%;'>")
                    sHtml.AppendLine("<tr style='height:25px'>")
                    sHtml.AppendLine("<th style='color:Black; font-weight:bold; float:left;'>For Emergency Contact  : " + oClinicalParamSettings.Rows(0)("EMERGENCY_PHNO").ToString() + " </th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                End If

                ' A stored review date is shown as day/month/year with a 12-hour time.
                If dtDisSummary.Rows(0)("ReviewDate").ToString().Trim <> "" Then
                    sHtml.AppendLine("<table border='0' id='TblReview'  width='100%' cellpadding='2' cellspacing='5'>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<th style='width:70px;text-align:left;'>Review on</th>")
                    sHtml.AppendLine("<th style='text-align:left;'>" + CDate(dtDisSummary.Rows(0)("ReviewDate")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) + " </th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                End If
                ' The review block is skipped only when DSN_REVIEWDAYS reads exactly "0". Review
                ' type 0 means Days, 1 means Weeks and any other value means Months. Example: 2
                ' with type 1 gives "Review after 2 Weeks". With a null type, strReviewType stays
                ' Nothing, which VB treats as equal to "", so the heading cell stays blank.
                If dtDisSummary.Rows(0)("DSN_REVIEWDAYS").ToString() <> "0" Then
                    If Not IsDBNull(dtDisSummary.Rows(0)("DSN_REVIEWTYPE")) Then
                        If dtDisSummary.Rows(0)("DSN_REVIEWTYPE").ToString() = 0 Then
                            strReviewType = "Days"
                        ElseIf dtDisSummary.Rows(0)("DSN_REVIEWTYPE").ToString() = 1 Then
                            strReviewType = "Weeks"
                        Else
                            strReviewType = "Months"
                        End If
                    End If
                    If strReviewType <> "" Then
                        ReviewDays = "Review after " + dtDisSummary.Rows(0)("DSN_REVIEWDAYS").ToString + " " + strReviewType
                    End If
                    sHtml.AppendLine("<table border='0' id='TblReview'  width='100%' cellpadding='2' cellspacing='5'>")
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<th style='text-align:left;'>" + ReviewDays + " </th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                End If

                ' The diet label comes from DSN_DIABETIC: 0 Normal, 1 Diabetic, 2 CRF. Val turns a
                ' null into 0, so a null also gives Normal. Each non-zero nutrient is added with
                ' its unit and a trailing comma. Example: type 1, calories 1800 and salt 5 give
                ' "Diabetic Diet,1800(C) Calories,5(gms) Salt,".
                Dim strDiet As String = ""
                DietType = Val(dtDisSummary.Rows(0)("DSN_DIABETIC").ToString())
                If DietType = 0 Then
                    strDiet += "Normal Diet,"
                ElseIf DietType = 1 Then
                    strDiet += "Diabetic Diet,"
                ElseIf DietType = 2 Then
                    strDiet += "CRF Diet,"
                End If
                ' AndAlso keeps the numeric comparison from running on a DBNull. VB converts the
                ' text to a number to compare it with 0.
                If Not IsDBNull(dtDisSummary.Rows(0)("DSN_cals")) AndAlso dtDisSummary.Rows(0)("DSN_cals").ToString() <> 0 Then
                    strDiet += dtDisSummary.Rows(0)("DSN_cals").ToString() + "(C) Calories,"
                End If
                If Not IsDBNull(dtDisSummary.Rows(0)("DSN_PROTIEN")) AndAlso dtDisSummary.Rows(0)("DSN_PROTIEN").ToString() <> 0 Then
                    strDiet += dtDisSummary.Rows(0)("DSN_PROTIEN").ToString() + " Protein,"
                End If
                If Not IsDBNull(dtDisSummary.Rows(0)("DSN_SALT")) AndAlso dtDisSummary.Rows(0)("DSN_SALT").ToString() <> 0 Then
                    strDiet += dtDisSummary.Rows(0)("DSN_SALT").ToString() + "(gms) Salt,"
                End If
                If Not IsDBNull(dtDisSummary.Rows(0)("DSN_K")) AndAlso dtDisSummary.Rows(0)("DSN_K").ToString() <> 0 Then
                    strDiet += dtDisSummary.Rows(0)("DSN_K").ToString() + "(meqv) Potassium,"
                End If
                If Not IsDBNull(dtDisSummary.Rows(0)("DSN_fluids")) AndAlso dtDisSummary.Rows(0)("DSN_fluids").ToString() <> 0 Then
                    strDiet += dtDisSummary.Rows(0)("DSN_fluids").ToString() + "(Ltrs) Fluids"
                End If

                If strDiet <> "" Then
                    sHtml.AppendLine("<table border='0' id='TblDiet'  width='100%' cellpadding='2' cellspacing='5'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Diet</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td style='width:500px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + strDiet + " </td>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                End If

                ' Other investigations come from the PhysicalExam column, HTML-encoded.
                If dtDisSummary.Rows(0)("PhysicalExam").ToString().Trim <> "" Then
                    sHtml.AppendLine("<table border='0' id='TblOtherInvgst'  width='100%'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Other Investigations</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtDisSummary.Rows(0)("PhysicalExam").ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                End If

                ' The sign-off block goes into its own builder and is placed in DivApproved, apart
                ' from the main content. It appears when at least one of the prepared, signed or
                ' approved names is present.
                If Not IsDBNull(dtDisSummary.Rows(0)("PreparedDrName")) Or Not IsDBNull(dtDisSummary.Rows(0)("SignedDrName")) Or Not IsDBNull(dtDisSummary.Rows(0)("ApprovedDrName")) Then
                    sAppHtml.AppendLine("<div width='100%' style='margin-top: 20px;margin-bottom: 20px;border-top: 1px solid rgb(14, 152, 218);'>")
                    If Not IsDBNull(dtDisSummary.Rows(0)("PreparedDrName")) Then
                        sAppHtml.AppendLine("<div style='margin-top: 48px;margin-left: 28px;'><span style='width: 15%;display: inline-block;'>Prepared By</span><span style='font-weight: bold;font-size: 12px;'>Dr. " + dtDisSummary.Rows(0)("PreparedDrName").ToString() + "</span></div>")
                    End If

                    If Not IsDBNull(dtDisSummary.Rows(0)("SignedDrName")) Then
                        sAppHtml.AppendLine("<div style='margin-top: 48px;margin-left: 28px;'><span style='width: 15%;display: inline-block;'>Signed By</span> <span style='font-weight: bold;font-size: 12px;'>Dr. " + dtDisSummary.Rows(0)("SignedDrName").ToString() + "</span></div>")
                    End If

                    If Not IsDBNull(dtDisSummary.Rows(0)("ApprovedDrName")) Then
                        ' When DSC_SIGNAUTH is "Y", the approver's signature image is requested
                        ' from AjaxRequest.aspx with the approver code in the query string.
                        ' Otherwise only the name is printed.
                        If dtDisSummary.Rows(0)("DSC_SIGNAUTH") = "Y" Then
                            sAppHtml.AppendLine("<div style='margin-left: 28px;margin-bottom: 20px;'><span style='width: 15%;display: inline-block;'>Approved By</span><span style='font-weight: bold;font-size: 12px;'>Dr. " + dtDisSummary.Rows(0)("ApprovedDrName").ToString() + "</span><img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & dtDisSummary.Rows(0)("APPROVEDCODE") & "'></div>")
                        Else
                            sAppHtml.AppendLine("<div style='margin-top: 48px;margin-left: 28px;margin-bottom: 20px;'><span style='width: 15%;display: inline-block;'>Approved By</span><span style='font-weight: bold;font-size: 12px;'>Dr. " + dtDisSummary.Rows(0)("ApprovedDrName").ToString() + "</span></div>")
                        End If
                    End If
                    sAppHtml.AppendLine("</div>")
                End If
                sHtml.AppendLine("<div id='divDsLabResults' >")

                'LABRESULT UPADTION
                oLabResultBLL = New LabResultBLL()

                ' Lab results are drawn for the summary's doctor and serial and the pt_no query
                ' value. The date range runs from the AdmitDate query value to today's date in
                ' dd/MM/yyyy. The many arguments are positional, so their order must match
                ' LoadLabResult.
                sHtml.AppendLine(oLabResultBLL.LoadLabResult(dtDisSummary.Rows(0)("Do_Code").ToString(), Request("pt_no"), Val(dtDisSummary.Rows(0)("Ds_slno").ToString()), "", Request("AdmitDate"), Date.Today.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture), "", "", "", "", "DISCHARGE", "DS", "", Request("HIDEOTHERINHEAD"), "Treatment", "", "DS", "", Request("ViewType"), "N", False, False, "", "", "", "N").ToString())
                sHtml.AppendLine("</div>")
                ' Radiology results are requested with the DoCode and pt_no query values, not the
                ' doctor on the summary row. The result is inserted into this div.
                sHtml.AppendLine("<div id='divDsRadiologyResults' >")
                'RADIOLOGY RESULT
                sHtml.AppendLine(oLabResultBLL.LoadRadiologyResult(Request("DoCode"), "N", "", "", "", "", "", "", "", Request("pt_no"), "", "Y", "", "").ToString())
                sHtml.AppendLine("</div>")

                ' This closes DivDischargeSub, which was opened according to the text-selection
                ' setting.
                sHtml.AppendLine("</div>")

                ' Both containers are assigned only here, after every section has been built. An
                ' exception at any earlier point leaves them without any of this method's markup.
                DivDischarge.InnerHtml = sHtml.ToString()
                DivApproved.InnerHtml = sAppHtml.ToString()
            Else
                ' With no summary row, a not-found message replaces the content and the scripts
                ' hide the print icon and toolbar. This message is used for every caller, not only
                ' "PrvDisSum".
                DivDischarge.InnerHtml = "Previous Discharge Summary Not Found"
                RunScript("$('#DivDischarge').addClass('cssNoContent');$('#imgPrint,#DivPageToolBar').hide();", True)
                RunScript("$('#DivDischarge').css({'margin-top':'50px','width':'80%'});", True)
            End If

        Catch ex As Exception
            ' Failures are logged with the method name, the exception message and the raw request
            ' URL, and are not rethrown.
            Dim objGenfunctions As New GenFunction
            objGenfunctions.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a pre-discharge draft from live consultation data rather than a saved summary. The
    ''' consultation found for the current moment supplies the keys for diagnoses and prescriptions.
    ''' A template table decides which narrative columns appear and under which labels. All patient
    ''' and doctor keys come from the query string, and the result is written only to DivDischarge.
    ''' </summary>
    Public Sub LoadPreDischargeSummary()
        Dim oIPDischargeBLL As New IPDischargeBLL
        Dim dtHosp As New DataTable
        Dim oHospitalBll As New HospitalBLL
        Dim dttemplate As New DataTable
        Dim sHtml As New System.Text.StringBuilder("")
        Dim RowNo As Integer
        Dim HasPrescription As Boolean
        Dim dtPresdrugsTable As New DataTable
        Dim dtAllergies As New DataTable
        Dim dtSurgerydat As New DataTable
        Dim dtDiagnosis As New DataTable
        HasPrescription = False
        Dim oDoctorBLL As New DoctorBLL
        Dim dtDoctorList As New DataTable
        Dim oCriteria As New Criteria
        Dim strDept As String = ""
        Dim strBu As String = ""
        Dim SpecName As String = ""
        Dim oClinicalSummaryBll As New ClinicalSummaryBLL
        Dim dtPreData As New DataTable
        Dim oIPConsultDto As New IPConsultDto
        Dim oIPConsultBLL As New IPConsultBLL
        Dim oIPPrescriptionBLL As New IPPrescriptionBLL()
        Dim oIpDiagnosisBLL As New IpDiagnosisBLL
        Dim ConsultDate As Date
        sHtml.Append("")

        Try
            ' ConsultDate is taken once. It serves both as the consultation lookup time and as the
            ' upper end of the lab result date range.
            ConsultDate = Date.Now
            ' The consultation's OpnKey drives the later choices: the diagnosis source, whether
            ' the prescription is taken from this consultation or a previous one, and the
            ' free-text fields.
            oIPConsultDto = oIPConsultBLL.GetIPConsultation(Request("IPNo"), Request("pt_no"), Request("DoCode"), ConsultDate, "", "", Date.MinValue)
            'LoadHospitalDetails
            dtHosp = oHospitalBll.RetrieveAsDt()
            ' The header text is built the same way as in LoadDischargeSummary. Here the hospital
            ' comes from the parameterless lookup, so no per-summary hospital code applies.
            strDept = dtHosp.Rows(0)("HospitalName")
            If Not IsDBNull(dtHosp.Rows(0)("HospitalAddress1")) Then
                strBu = dtHosp.Rows(0)("HospitalAddress1")
            End If
            If Not IsDBNull(dtHosp.Rows(0)("HospitalAddress2")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & ", " & dtHosp.Rows(0)("HospitalAddress2")
                Else
                    strBu = dtHosp.Rows(0)("HospitalAddress2")
                End If
            End If
            If Not IsDBNull(dtHosp.Rows(0)("HospitalAddress3")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & ", " & dtHosp.Rows(0)("HospitalAddress3")
                Else
                    strBu = dtHosp.Rows(0)("HospitalAddress3")
                End If
            End If
            If Not IsDBNull(dtHosp.Rows(0)("HospitalAddress4")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & ", " & dtHosp.Rows(0)("HospitalAddress4")
                Else
                    strBu = dtHosp.Rows(0)("HospitalAddress4")
                End If
            End If
            If Not IsDBNull(dtHosp.Rows(0)("HospitalPhone")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & "<br/>Phone : " & dtHosp.Rows(0)("HospitalPhone")
                Else
                    strBu = "<br/>Phone: " & dtHosp.Rows(0)("HospitalPhone")
                End If
            End If
            If Not IsDBNull(dtHosp.Rows(0)("HospitalEmail")) Then
                If strBu.Trim().Length > 0 Then
                    strBu = strBu & ", Email : " & dtHosp.Rows(0)("HospitalEmail")
                Else
                    strBu = "Email : " & dtHosp.Rows(0)("HospitalEmail")
                End If
            End If

            ' SpecName takes CvSlno when that query value is present and falls back to TrSlno. It
            ' then selects the clinical summary data.
            If Request("CvSlno") <> "" Then
                SpecName = Request("CvSlno")
            Else
                SpecName = Request("TrSlno")
            End If

            ' Each template row names a column of dtPreData in DTC_PREDISDBCOULMNNAME, along with
            ' its display label. The history loop below walks these rows in order.
            dttemplate = oClinicalSummaryBll.ClinicalSummaryTemplate()

            dtPreData = oClinicalSummaryBll.GetClinicalSummary(Request("IPNo"), Request("DoCode"), Request("pt_no"), SpecName, Request("OpnKey"))

            ' The doctor is looked up by the DoCode query value. Row 0 supplies the department
            ' heading, so an unknown code throws and ends in the catch block.
            oCriteria.Add("DoCode", "=", Request("DoCode").ToString(), "")
            dtDoctorList = oDoctorBLL.RetrieveAsDt(oCriteria, "")

            ' The draft's outer div never gets the text-selection style that LoadDischargeSummary
            ' may add.
            sHtml.AppendLine("<div id='DivDischargeSub' Style='height: 96%;width=100%;padding:4px'>")
            sHtml.AppendLine("<table class='TableData FS11'  id='TblLogo'  width='10%'  style='float: left'>")
            sHtml.AppendLine("<tr style='height:30px;font-size: 23px;'>")
            sHtml.AppendLine("<th width='8%'>")
            sHtml.AppendLine("<img alt='' style='padding-right: 10px;' src='../img/HospitalLogo.png' data-logo='[DEMO HOSPITAL]'>")
            sHtml.AppendLine("</th>")
            sHtml.AppendLine("</tr>")
            sHtml.AppendLine("</table>")
            sHtml.AppendLine("<table class='TableData FS11'  id='TblHosp'  width='84%' style='float: right' >")
            sHtml.AppendLine("<tr style='height:30px;font-size: 23px;'>")
            sHtml.AppendLine("<th style='text-align:left;' >" + strDept + "</th>")
            sHtml.AppendLine("</tr>")
            sHtml.AppendLine("<tr style='height:30px;font-size: 15px;'>")
            sHtml.AppendLine("<th style='text-align:left;'>" + strBu + "</th>")
            sHtml.AppendLine("</tr>")
            sHtml.AppendLine("</table>")
            sHtml.AppendLine("<table width='100%' border='0' class='HeadStyle' cellspacing='0' cellpadding='1'> <tbody>")
            sHtml.AppendLine("<tr >")
            sHtml.AppendLine("<th style='text-align:center;font-size: medium;background-color: rgb(39, 147, 246);' colspan='6'>PRE - DISCHARGE SUMMARY</th>")
            sHtml.AppendLine("</tr>")
            sHtml.AppendLine("</tbody></table>")
            sHtml.AppendLine("<table class='TableData FS11'  id='TblDisSummary'  width='100%' >")
            If dtDoctorList.Rows(0)("dpc_HeadDisSummprint").ToString() <> "" Then
                sHtml.AppendLine("<tr style='height:25px'>")
                sHtml.AppendLine("<th class='depthead' colspan='6' style='text-align:center'>" + dtDoctorList.Rows(0)("dpc_HeadDisSummprint").ToString() + "</th>")
                sHtml.AppendLine("</tr>")
            Else
                sHtml.AppendLine("<tr style='height:25px'>")
                sHtml.AppendLine("<th class='depthead' colspan='6'>DEPARTMENT OF " + dtDoctorList.Rows(0)("DPC_DESC").ToString() + "</th>")
                sHtml.AppendLine("</tr>")
            End If
            sHtml.AppendLine("</table>")

            ' The draft header is built without a death date, so GenerateIpPatientInfo uses its
            ' default layout.
            sHtml.AppendLine(GenerateIpPatientInfo())

            ' Diagnoses for the current consultation are loaded only when it has an OpnKey.
            If oIPConsultDto.OpnKey > 0 Then
                dtDiagnosis = oIpDiagnosisBLL.LoadDiagnosis(Request("pt_no"), oIPConsultDto.OpnKey, Nothing, Request("DoCode"), "", "")
            End If
            Dim CopiedtDiagnosis As DataTable
            ' Clone copies only the schema, so CopiedtDiagnosis starts empty. It gains rows only
            ' through the fallback below.
            CopiedtDiagnosis = dtDiagnosis.Clone()
            ' When the consultation has no diagnoses, all of the patient's diagnoses are loaded
            ' with key 0. Only the rows of the highest OPN_KEY are kept, sorted by ICD level, then
            ' by newest date. Example: keys 10 and 12 keep only the rows with key 12.
            If dtDiagnosis Is Nothing Or dtDiagnosis.Rows.Count = 0 Or oIPConsultDto.OpnKey = 0 Then

                dtDiagnosis = oIpDiagnosisBLL.LoadDiagnosis(Request("pt_no"), 0, Nothing, Request("DoCode"), "", "")

                If dtDiagnosis.Rows.Count > 0 Then
                    ' Some row always holds the maximum key, so the selection is never empty here,
                    ' and CopyToDataTable receives at least one row.
                    CopiedtDiagnosis = dtDiagnosis.Select("OPN_KEY= max(OPN_KEY)", "OPN_KEY desc,ICD_LEVEL asc,VSD_DATE desc").CopyToDataTable()
                End If
            End If
            If dtDiagnosis.Rows.Count > 0 Or CopiedtDiagnosis.Rows.Count > 0 Then

                sHtml.AppendLine("<table border='0' id='TblData'  width='100%' cellpadding='2' cellspacing='5'>")
                sHtml.AppendLine("<tr style='height:20px'>")
                sHtml.AppendLine("<th Class='DisHead'>Final Diagnosis</th>")
                sHtml.AppendLine("</tr>")
                sHtml.AppendLine("<tr><td>")

                sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                sHtml.AppendLine("<tr>")
                sHtml.AppendLine("<td>")
                ' The fallback copy is preferred whenever it has rows. Otherwise the
                ' consultation's own diagnoses are listed. An ICD_TYPE of 1 adds a bold "? "
                ' prefix.
                If CopiedtDiagnosis.Rows.Count = 0 Then
                    For Each row As DataRow In dtDiagnosis.Rows
                        sHtml.AppendLine("<article>")
                        If row("ICD_TYPE") = 1 Then
                            sHtml.AppendLine("<b>? ")
                        End If
                        sHtml.AppendLine(row("ICD_CODE") & " - " & row("ICD_DESC") & " </b></article>")
                    Next
                Else
                    For Each row As DataRow In CopiedtDiagnosis.Rows
                        sHtml.AppendLine("<article>")
                        If row("ICD_TYPE") = 1 Then
                            sHtml.AppendLine("<b>? ")
                        End If
                        sHtml.AppendLine(row("ICD_CODE") & " - " & row("ICD_DESC") & " </b></article>")
                    Next
                End If

                sHtml.AppendLine("<td>")
                sHtml.AppendLine("</tr>")
                sHtml.AppendLine("</Table>")


                sHtml.AppendLine("</td></tr>")
                sHtml.AppendLine("<tr style='height:30px'>")
                sHtml.AppendLine("</tr>")
                sHtml.AppendLine("</Table>")
            End If

            ' HasPrescription is still False at this point, so the Other Diagnosis heading is
            ' always printed with the text.
            If Not IsDBNull(oIPConsultDto.IPOthrDiagnosis) AndAlso oIPConsultDto.IPOthrDiagnosis <> "" Then

                sHtml.AppendLine("<table border='0' id='TblOtherInvestigation'  width='100%' cellpadding='2' cellspacing='5'>")
                If HasPrescription = False Then
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead' colspan='5'>Other Diagnosis</th>")
                    sHtml.AppendLine("</tr>")
                End If
                sHtml.AppendLine("<tr style='height:30px'>")
                sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(oIPConsultDto.IPOthrDiagnosis.ToString()) + " </td>")
                sHtml.AppendLine("</tr>")
                sHtml.AppendLine("</Table>")
            End If

            'HISTORY AND EXAMINATION

            If Not dttemplate Is Nothing AndAlso dttemplate.Rows.Count > 0 Then

                sHtml.AppendLine("<table border='0' id='TblHistory'  width='100%' cellpadding='2' cellspacing='5'>")

                ' For each template row, the named column is read from the first pre-discharge
                ' data row. A non-null value is shown, trimmed and HTML-encoded, under the
                ' template's label. Display order follows the template rows.
                For i As Integer = 0 To dttemplate.Rows.Count - 1
                    If dtPreData.Rows.Count > 0 Then
                        If Not IsDBNull(dtPreData.Rows(0).Item(dttemplate.Rows(i)("DTC_PREDISDBCOULMNNAME"))) Then
                            sHtml.AppendLine("<tr style='height:20px'>")
                            sHtml.AppendLine("<th Class='DisHead'>" & dttemplate.Rows(i)("DTC_DISPLAYDESC") & "</th>")
                            sHtml.AppendLine("</tr>")
                            sHtml.AppendLine("<tr style='height:30px'>")
                            sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(dtPreData.Rows(0).Item(dttemplate.Rows(i)("DTC_PREDISDBCOULMNNAME")).ToString().Trim) + " </td>")
                            sHtml.AppendLine("</tr>")
                        End If
                    End If
                Next
                sHtml.AppendLine("</Table>")

            End If

            'SURGICAL DETAILS
            dtSurgerydat = oClinicalSummaryBll.GetSurgeryDetails(Request("IPNo"), Request("pt_no"), Request("DoCode"), "", Date.MinValue)
            ' The same surgery rows feed two tables: a three-column summary and a seven-column
            ' detailed table. Numbering starts again for the second.
            RowNo = 0
            If dtSurgerydat.Rows.Count > 0 Then
                If dtSurgerydat.Rows.Count > 0 Then
                    sHtml.AppendLine("<table class='TableData FS11' style='width:100%;'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th colspan='3' Class='DisHead'>Surgery Details</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</table>")
                    sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td class='TableHead'>Sl#</td>")
                    sHtml.AppendLine("<td class='TableHead'>Surgery Date</td>")
                    sHtml.AppendLine("<td class='TableHead'>Surgery Name</td>")
                    sHtml.AppendLine("</tr>")
                End If
                For Each row As DataRow In dtSurgerydat.Rows
                    RowNo += 1
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td class='TableData'>" & RowNo & "</td>")
                    ' OT_DATE uses the invariant dd/MM/yyyy format. A null writes a lone
                    ' double-quote character, as in the discharge view.
                    If Not IsDBNull(row("OT_DATE")) Then
                        sHtml.AppendLine("<td class='TableData'> " + CDate(row("OT_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "</td>")
                    Else
                        sHtml.AppendLine("<td class='TableData'> """ + "</td>")
                    End If

                    sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("OPRPROCEDURE")), "", row("OPRPROCEDURE")) & "</td>")
                    sHtml.AppendLine("</tr>")
                Next
                sHtml.AppendLine("</Table>")
                If dtSurgerydat.Rows.Count > 0 Then


                    sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th colspan='7' Class='DisHead'>Surgical Details</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td class='TableHead'>Sl#</td>")
                    sHtml.AppendLine("<td class='TableHead'>Surgery Date</td>")
                    sHtml.AppendLine("<td class='TableHead'>Speciality</td>")
                    sHtml.AppendLine("<td class='TableHead'>Surgery Name</td>")
                    sHtml.AppendLine("<td class='TableHead'>Operative findings</td>")
                    sHtml.AppendLine("<td class='TableHead'>Description</td>")
                    sHtml.AppendLine("<td class='TableHead'>Post Operative diagnosis</td>")
                    sHtml.AppendLine("</tr>")

                End If

                ' Numbering restarts so the detailed table's serials match the rows of the summary
                ' table above.
                RowNo = 0
                For Each row As DataRow In dtSurgerydat.Rows
                    RowNo += 1
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td class='TableData'>" & RowNo & "</td>")
                    If Not IsDBNull(row("OT_DATE")) Then
                        sHtml.AppendLine("<td class='TableData'> " + CDate(row("OT_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "</td>")
                    Else
                        sHtml.AppendLine("<td class='TableData'> """ + "</td>")
                    End If
                    sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("SP_NAME")), "", row("SP_NAME")) & "</td>")
                    sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("OPRPROCEDURE")), "", row("OPRPROCEDURE")) & "</td>")
                    sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("OPER_FINDINGS")), "", row("OPER_FINDINGS")) & "</td>")
                    sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("DESC_PROC")), "", row("DESC_PROC")) & "</td>")
                    sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("POSTOPER")), "", row("POSTOPER")) & "</td>")
                    sHtml.AppendLine("</tr>")
                Next
                sHtml.AppendLine("</Table>")
            End If

            'ALLERGIES
            RowNo = 0
            ' Allergies are loaded from the pt_no query value. When it is empty, the section is
            ' skipped.
            If Request("pt_no") <> "" Then
                dtAllergies = oIPDischargeBLL.LoadDischargeAllergies(Request("pt_no"))
            End If
            If dtAllergies.Rows.Count > 0 Then
                If dtAllergies.Rows.Count > 0 Then
                    sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th colspan='2' Class='DisHead'>Allergies</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td class='TableHead'>Sl#</td>")
                    sHtml.AppendLine("<td class='TableHead'>Medicine</td>")
                    sHtml.AppendLine("</tr>")
                End If
                For Each row As DataRow In dtAllergies.Rows
                    RowNo += 1
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td class='TableData'>" & RowNo & "</td>")
                    sHtml.AppendLine("<td class='TableData'> " + StrConv(IIf(IsDBNull(row("Meddesc")), "", row("Meddesc")), VbStrConv.ProperCase) + "</td>")
                    sHtml.AppendLine("</tr>")
                Next
                sHtml.AppendLine("</Table>")
            End If

            'PRESCRIPTION MEDICINES
            If oIPConsultDto.OpnKey > 0 Then
                dtPresdrugsTable = oIPPrescriptionBLL.LoadPrescription(oIPConsultDto.OpnKey, "", Request("CvSlno"), Request("TrSlno"), "", "N", "N", "N", "", "", "N")
                If dtPresdrugsTable IsNot Nothing AndAlso dtPresdrugsTable.Rows.Count = 0 Then
                    dtPresdrugsTable = oIPPrescriptionBLL.LoadPreviousPrescription(Request("pt_no"), Request("Docode"), 0, Request("IpNo"), False)
                End If
            Else
                dtPresdrugsTable = oIPPrescriptionBLL.LoadPreviousPrescription(Request("pt_no"), Request("Docode"), 0, Request("IpNo"), False)
            End If

            RowNo = 0
            If dtPresdrugsTable.Rows.Count > 0 Then
                If dtPresdrugsTable.Rows.Count > 0 Then
                    sHtml.AppendLine("<table class='TableData FS11' style='width:100%;'>")
                    sHtml.AppendLine("<tr style='height:20px'>")
                    sHtml.AppendLine("<th Class='DisHead'>Advice on Discharge</th>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                    sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td class='TableHead'>Sl#</td>")
                    sHtml.AppendLine("<td class='TableHead'>Medicine</td>")
                    sHtml.AppendLine("<td class='TableHead'>Dosage</td>")
                    sHtml.AppendLine("<td class='TableHead'>Days</td>")
                    sHtml.AppendLine("<td class='TableHead'>Remarks</td>")
                    sHtml.AppendLine("</tr>")
                End If

                For Each row As DataRow In dtPresdrugsTable.Rows
                    RowNo += 1
                    sHtml.AppendLine("<tr>")
                    sHtml.AppendLine("<td class='TableData'>" & RowNo & "</td>")
                    ' The medicine cell shows the medicine name followed by the generic name in
                    ' brackets, both in proper case.
                    sHtml.AppendLine("<td class='TableData'>" + StrConv(row("MedicineName"), VbStrConv.ProperCase) + " (" + StrConv(row("GenericName"), VbStrConv.ProperCase) + ")</td>")
                    sHtml.AppendLine("<td class='TableData'> " & IIf(IsDBNull(row("Dosage")), "", row("Dosage")) & "</td>")
                    ' The Days column is filled from Total_Qty.
                    sHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("Total_Qty")), "", row("Total_Qty")) & "</td>")
                    sHtml.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(row("Remarks")), "", row("Remarks")).ToString()) & "</td>")
                    sHtml.AppendLine("</tr>")
                    HasPrescription = True
                Next
                sHtml.AppendLine("</Table>")

                'OTHER ADVICE
                If Not IsDBNull(oIPConsultDto.IPOthrAdvice) AndAlso oIPConsultDto.IPOthrAdvice <> "" Then

                    ' This block sits inside the prescription branch, after at least one medicine
                    ' row set HasPrescription. The other-advice text therefore prints without its
                    ' own heading row. With no prescriptions, neither this nor the investigation
                    ' text appears.
                    sHtml.AppendLine("<table border='0' id='TblOtherAdvice'  width='100%' cellpadding='2' cellspacing='5'>")
                    If HasPrescription = False Then
                        sHtml.AppendLine("<tr style='height:20px'>")
                        sHtml.AppendLine("<th Class='DisHead' colspan='5'>Other Advices</th>")
                        sHtml.AppendLine("</tr>")
                    End If
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(oIPConsultDto.IPOthrAdvice.ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                End If

                'INVESTIGATION
                If Not IsDBNull(oIPConsultDto.IPOthrInvestigation) AndAlso oIPConsultDto.IPOthrInvestigation <> "" Then

                    ' Other investigation text follows the same rule as other advice. It needs
                    ' prescriptions to appear at all, and its heading row is left out because
                    ' HasPrescription is already True.
                    sHtml.AppendLine("<table border='0' id='TblOtherInvestigation'  width='100%' cellpadding='2' cellspacing='5'>")
                    If HasPrescription = False Then
                        sHtml.AppendLine("<tr style='height:20px'>")
                        sHtml.AppendLine("<th Class='DisHead' colspan='5'>Other Investigation</th>")
                        sHtml.AppendLine("</tr>")
                    End If
                    sHtml.AppendLine("<tr style='height:30px'>")
                    sHtml.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + HttpUtility.HtmlEncode(oIPConsultDto.IPOthrInvestigation.ToString()) + " </td>")
                    sHtml.AppendLine("</tr>")
                    sHtml.AppendLine("</Table>")
                End If
            End If

            ' Draft lab results are not tied to a summary serial. The range runs from the
            ' AdmitDate query value to ConsultDate.
            sHtml.AppendLine("<div id='divDsLabResults' >")
            'LABRESULT UPADTION
            Dim oLabResultBLL As New LabResultBLL()
            sHtml.AppendLine(oLabResultBLL.LoadLabResult(Request("DoCode"), Request("pt_no"), "", "", Request("AdmitDate"), ConsultDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture), "", "", "", "", "", "", "", Request("HIDEOTHERINHEAD"), "Treatment", "", "", "", Request("ViewType"), "N", False, False, "", "", "", "N").ToString())
            sHtml.AppendLine("</div>")

            sHtml.AppendLine("<div id='divDsRadiologyResults' >")
            'RADIOLOGY RESULT
            sHtml.AppendLine(oLabResultBLL.LoadRadiologyResult(Request("DoCode"), "N", "", "", "", "", "", "", "", Request("pt_no"), "", "Y", "", "").ToString())
            sHtml.AppendLine("</div>")
            sHtml.AppendLine("</div>")


            ' Only DivDischarge is set, because the draft has no sign-off block.
            DivDischarge.InnerHtml = sHtml.ToString()

        Catch ex As Exception
            Dim objGenfunctions As New GenFunction
            objGenfunctions.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the patient header table as HTML: ID with gender and age, name with DOB, address
    ''' with admit date, an optional death row, the second address line with bed, then region with
    ''' discharge date. An unset DeathDate equals Nothing, the default Date, so "DeathDate &lt;&gt;
    ''' Nothing" is how a death date is detected. If no inpatient row is found, only the opening
    ''' Patient ID cells are returned. It returns Nothing on any exception.
    ''' </summary>
    Public Function GenerateIpPatientInfo(Optional ByRef DeathDate As Date = Nothing) As String
        ' In VB, one "As New" in a multi-variable declaration gives each of the three names its
        ' own new DataTable. So dtPtTableList is empty rather than Nothing when neither branch
        ' fills it.
        Dim dtPatientAdmissions, dtPtTableList, dtDischargeDate As New DataTable

        Dim IpBll As New InPatientBLL
        Dim objGenFunctions As New GenFunction
        Dim sHtml As New System.Text.StringBuilder("")
        Dim oIPDischargeBLL As New IPDischargeBLL
        Try
            Dim oPatientBll As PatientBLL
            sHtml.Append("")
            sHtml.Append("<table width='100%' id='TblDisPatInfo' class='CommonTable  TableData'>")
            sHtml.Append("<tbody><tr>")
            sHtml.Append("<td bgcolor='#F5F5F5' class='style1'>Patient ID</td>")
            ' Without an IpNo in the request, the patient's first admission from the admissions
            ' list supplies the admission number. If there are no admissions, the Patient ID value
            ' cell is not written and the rest of the table is skipped.
            If Request("IpNo") Is Nothing Then
                dtPatientAdmissions = IpBll.GetPatientAdmissonsList(Request("Pt_No").ToString())
                If dtPatientAdmissions.Rows.Count > 0 Then
                    dtPtTableList = IpBll.GetInPatientInfo(dtPatientAdmissions.Rows(0)("IP_NO").ToString())
                    sHtml.Append("<td class='PatientDetails'><strong>" + HttpUtility.HtmlEncode(Request("Pt_No").ToString()) + "</strong></td>")
                End If
            Else
                'Checking if the  patient is inpatient / Discharged Patient
                dtPtTableList = IpBll.GetInPatientInfo(Request.QueryString("IpNo").ToString())
                ' On this path, the inpatient info is read with the IpNo taken from the query
                ' string in particular.
                sHtml.Append("<td class='PatientDetails'><strong>" + HttpUtility.HtmlEncode(Request("Pt_No").ToString()) + "</strong></td>")
            End If
            If dtPtTableList.Rows.Count > 0 Then
                sHtml.Append("<td bgcolor='#F5F5F5'>Gender / Age</td>")
                ' Gender and age are shown only when both Sex and YearAge are present. The age
                ' reads as years, months and days, and the gender text comes from GetGender.
                If Not IsDBNull(dtPtTableList.Rows(0)("Sex")) And Not IsDBNull(dtPtTableList.Rows(0)("YearAge")) Then
                    sHtml.Append("<td class='PatientDetails'><strong>" + objGenFunctions.GetGender(dtPtTableList.Rows(0)("Sex")) + "/" + dtPtTableList.Rows(0)("YearAge").ToString() + " Years, " + dtPtTableList.Rows(0)("MonthAge").ToString() + " Months, " + dtPtTableList.Rows(0)("DayAge").ToString() + " Days</strong></td>")
                Else
                    sHtml.Append("<td><strong></strong></td>")
                End If
                sHtml.Append("</tr>")
                sHtml.Append("<tr>")
                sHtml.Append("<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>")
                If Not IsDBNull(dtPtTableList.Rows(0)("PatientName")) Then
                    sHtml.Append("<td width='37%' class='PatientDetails'><strong>" + StrConv(dtPtTableList.Rows(0)("PatientName").ToString, VbStrConv.ProperCase) + "</strong></td>")
                Else
                    sHtml.Append("<td width='37%'><strong></strong></td>")
                End If
                sHtml.Append("<td bgcolor='#F5F5F5'>DOB</td>")
                If Not IsDBNull(dtPtTableList.Rows(0)("PTD_DOB")) Then
                    sHtml.Append(" <td class='PatientDetails'><strong>" + objGenFunctions.GetDateString(CDate(dtPtTableList.Rows(0)("PTD_DOB").ToString), "dd/MM/yyyy") + "</strong></td>")
                Else
                    sHtml.Append(" <td><strong></strong></td>")
                End If
                sHtml.Append("</tr>")
                sHtml.Append(" <tr>")
                sHtml.Append("<td bgcolor='#F5F5F5' class='style1'>Address</td>")
                If Not IsDBNull(dtPtTableList.Rows(0)("address1")) Then
                    sHtml.Append(" <td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dtPtTableList.Rows(0)("address1").ToString()) & "</strong></td>")
                Else
                    sHtml.Append(" <td><strong></strong></td>")
                End If
                sHtml.Append("<td bgcolor='#F5F5F5'>Admit Date</td>")
                If Not IsDBNull(dtPtTableList.Rows(0)("AdmitDate")) Then
                    sHtml.Append("<td class='PatientDetails'><strong>" + objGenFunctions.GetDateString(CDate(dtPtTableList.Rows(0)("AdmitDate")), "dd/MM/yyyy hh:mm:ss tt") + "</strong></td>")
                Else
                    sHtml.Append("<td><strong></strong></td>")
                End If

                ' With a death date, the second and third address lines move into an extra row
                ' beside Death Date. The following row then gets two blank label cells and no
                ' address.
                If DeathDate <> Nothing Then
                    sHtml.Append("</tr>")
                    sHtml.Append("<tr>")
                    sHtml.Append("<td bgcolor='#F5F5F5' class='style1'></td>")
                    If Not IsDBNull(dtPtTableList.Rows(0)("address2")) Then
                        sHtml.Append("<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dtPtTableList.Rows(0)("address2").ToString()))
                        If Not IsDBNull(dtPtTableList.Rows(0)("address3")) Then
                            sHtml.Append("," & HttpUtility.HtmlEncode(dtPtTableList.Rows(0)("address3").ToString()) & "</strong></td>")
                        Else
                            sHtml.Append("</strong></td>")
                        End If
                    Else
                        sHtml.Append("<td><strong></strong></td>")
                    End If
                    sHtml.Append("<td bgcolor='#F5F5F5'>Death Date</td>")
                    sHtml.Append("<td class='PatientDetails'><strong>" + objGenFunctions.GetDateString(DeathDate, "dd/MM/yyyy hh:mm:ss tt") + "</strong></td>")
                End If
                sHtml.Append("</tr>")
                sHtml.Append(" <tr>")
                If DeathDate <> Nothing Then
                    sHtml.Append("<td bgcolor='#F5F5F5' class='style1'></td>")
                End If
                sHtml.Append("<td bgcolor='#F5F5F5' class='style1'></td>")
                ' Without a death date, the second and third address lines appear here, beside the
                ' bed number. address3 is added after a comma only when present.
                If DeathDate = Nothing Then
                    If Not IsDBNull(dtPtTableList.Rows(0)("address2")) Then
                        sHtml.Append("<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dtPtTableList.Rows(0)("address2").ToString()))
                        If Not IsDBNull(dtPtTableList.Rows(0)("address3")) Then
                            sHtml.Append("," & HttpUtility.HtmlEncode(dtPtTableList.Rows(0)("address3").ToString()) & "</strong></td>")
                        Else
                            sHtml.Append("</strong></td>")
                        End If
                    Else
                        sHtml.Append("<td><strong></strong></td>")
                    End If
                End If

                sHtml.Append("<td bgcolor='#F5F5F5'>Bed</td>")
                If Not IsDBNull(dtPtTableList.Rows(0)("BedNo")) Then
                    sHtml.Append(" <td class='PatientDetails'><strong>" & dtPtTableList.Rows(0)("BedNo") & "</strong></td>")
                Else
                    sHtml.Append(" <td><strong></strong></td>")
                End If
                sHtml.Append("</tr>")
                oPatientBll = New PatientBLL
                ' Region comes from the patient list. The filter has single quotes doubled so the
                ' patient number stays inside the quoted literal. Row 0 is read, so an unmatched
                ' patient throws.
                dtPatientAdmissions = oPatientBll.GetPatientList("PT_NO='" + Request("Pt_No").ToString().Replace("'", "''") + "'")
                sHtml.Append("<tr>")
                sHtml.Append("<td bgcolor='#F5F5F5'>Region</td>")
                sHtml.Append("<td class='PatientDetails'><strong>" & IIf(IsDBNull(dtPatientAdmissions.Rows(0)("REGION")), "", dtPatientAdmissions.Rows(0)("REGION")) & "</strong></td>")
                sHtml.Append("<td bgcolor='#F5F5F5'>Discharge Date</td>")

                ' A discharge date on the inpatient row is preferred. Otherwise GetDischargeDate
                ' is asked by patient and IpNo, and its first row's disdate is shown when not
                ' null.
                If Not IsDBNull(dtPtTableList.Rows(0)("DischargeDate")) Then
                    sHtml.Append("<td class='PatientDetails'><strong>" + objGenFunctions.GetDateString(CDate(dtPtTableList.Rows(0)("DischargeDate")), "dd/MM/yyyy hh:mm:ss tt") + "</strong></td>")
                Else
                    dtDischargeDate = oIPDischargeBLL.GetDischargeDate(Request("Pt_No").ToString(), Request.QueryString("IpNo").ToString, "", "", "")
                    If Not dtDischargeDate Is Nothing AndAlso Not IsDBNull(dtDischargeDate.Rows(0).Item("disdate")) Then
                        sHtml.Append("<td class='PatientDetails'><strong>" + objGenFunctions.GetDateString(CDate(dtDischargeDate.Rows(0).Item("disdate")), "dd/MM/yyyy hh:mm:ss tt") + "</strong></td>")
                    Else
                        sHtml.Append("<td><strong></strong></td>")
                    End If

                End If
                sHtml.Append("</tr>")
                sHtml.Append(" </tbody></table>")

            End If
            ' Assigning to the function name sets the return value. The try block ends here, so
            ' this assignment is what the caller receives on success.
            GenerateIpPatientInfo = sHtml.ToString()
        Catch ex As Exception
            objGenFunctions.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' On failure the caller gets Nothing. Appending Nothing with AppendLine adds only a
            ' line break, so the page renders without a patient header.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs only on the first request, not on postbacks. After the session check, the doctor's
    ''' text-selection setting sets the hidden flag and, when on, triggers the client script.
    ''' CallFrom then routes the request: "PreDischargeSummary" builds the draft, the two
    ''' previous-summary values load the date list and then the summary, and any other value loads
    ''' the summary directly.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Dim objGenFunctions As New GenFunction
            objGenFunctions.CheckSession()
            Dim oSettingsBLL As New Datamate.Mediware.CAS.Domain.SettingsBLL
            Dim oDocsettings As New DoctorSettingsDto
            oDocsettings = oSettingsBLL.GetDoctorSettings(Request("DoCode"))
            If oDocsettings.EnableTextSelection Then
                objGenFunctions.RunScript(Me, "AddSelectClass();", True)
                Me.hdnDocSelEnable.Value = "Y"
            Else
                Me.hdnDocSelEnable.Value = "N"
            End If
            If Request("CallFrom") = "PreDischargeSummary" Then
                LoadPreDischargeSummary()
                RunScript("$('#divTools1').hide();", True)
            ElseIf Request("CallFrom") = "PrvDisSum" Or Request("CallFrom") = "PrvDisSumD" Then
                RunScript("$('#DivPageToolBar').show();", True)
                RunScript("$('#TblLogo,#TblHosp').show();", True)
                ' LoadDischargeDates must run before LoadDischargeSummary, because it fills
                ' _Dsslno and _ipno, which the "PrvDisSum" path reads.
                LoadDischargeDates()
                LoadDischargeSummary()
            Else
                LoadDischargeSummary()
            End If
            ' In the IP view, the close button is hidden whichever CallFrom path ran.
            If Request("OPIP") = "IP" Then
                RunScript("$('#imgbtnclose').hide();", True)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Registers a client script block, wrapped in a jQuery document-ready handler when
    ''' addScriptTag is set. The final True asks ASP.NET to add the script tags itself. A key that
    ''' was already registered is ignored, so each key adds a Rnd value to a timestamp to the
    ''' second. Example: two calls in the same second still get different keys and both run.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ClientScript.RegisterClientScriptBlock(Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub
    ''' <summary>
    ''' Builds the list of the patient's discharges, one li per row, carrying data attributes for
    ''' admission, doctor, dates and serials. The first row is marked MenuActive, and its Ds_slno
    ''' and IP_NO are stored in the fields that LoadDischargeSummary reads. The list is written to
    ''' IPDateSelDiv only after the loop, so an exception leaves that div unchanged.
    ''' </summary>
    Private Sub LoadDischargeDates()
        Dim DataDac As New DischargeSummaryBLL
        Dim dtDateNew As New DataTable
        Dim strNavLi As String = ""
        Dim strDataAttributes As String = ""
        Dim CountNo As Integer = 0
        Dim objGenFunctions As New GenFunction
        Try
            dtDateNew = DataDac.GetDischargeDate(Request("Pt_No").ToString(), 0)
            strNavLi += "<ul style='padding-left: 0px; margin-top: 0px;'>"
            For Each row In dtDateNew.Rows
                strDataAttributes = ""
                ' Attribute values are concatenated without quotes, and nulls become blanks.
                ' Example: data-ipno=IP1 data-docode=D2.
                strDataAttributes &= " data-ipno=" & IIf(IsDBNull(row("IP_NO")), "", row("IP_NO"))
                strDataAttributes &= " data-docode=" & IIf(IsDBNull(row("do_code")), "", row("do_code"))
                ' The admission and discharge dates go through CDate, then appear in the
                ' attributes as dd/MM/yyyy. A null date throws here and lands in the catch block.
                strDataAttributes += " data-admdate=" + objGenFunctions.GetDateString(CDate(row("IPD_Date")), "dd/MM/yyyy")
                strDataAttributes += " data-disdate=" + objGenFunctions.GetDateString(CDate(row("IPD_DISC")), "dd/MM/yyyy")
                strDataAttributes &= " data-trslno=" & IIf(IsDBNull(row("Tr_Slno")), "", row("Tr_Slno"))
                strDataAttributes &= " data-cvslno=" & IIf(IsDBNull(row("Cv_slno")), "", row("Cv_slno"))
                strDataAttributes &= " data-dsslno=" & IIf(IsDBNull(row("Ds_slno")), "", row("Ds_slno"))
                ' Only the first row sets the active item and the stored keys, so the first row
                ' returned decides which summary loads first.
                If CountNo = 0 Then
                    _Dsslno = row("Ds_slno")
                    _ipno = row("IP_NO")
                    strNavLi += " <li class='MenuActive' " + strDataAttributes + ">"
                Else
                    strNavLi += " <li " + strDataAttributes + ">"
                End If
                ' Each item shows the discharge date, the doctor name after "Dr. ", and, when
                ' present, the hospital or clinic description. An empty span keeps the layout when
                ' there is no description.
                strNavLi += "<span class='DClass'>" + objGenFunctions.GetDateString(CDate(row("IPD_DISC")), "dd/MM/yyyy") + "</span> "
                strNavLi &= "<span class='DDClass'>Dr. " & IIf(IsDBNull(row("Doc_name")), "", row("Doc_name")) & "</span>"
                If Not IsDBNull(row("MHC_DESC")) Then
                    strNavLi &= "<span class='MHClass'>Hospital/Clinic : " & IIf(IsDBNull(row("MHC_DESC")), "", row("MHC_DESC")) & "</span> "
                Else
                    strNavLi += "<span class='MHClass'></span> "
                End If
                strNavLi += "</li>"
                CountNo += 1
            Next
            strNavLi += "</ul>"
            Me.IPDateSelDiv.InnerHtml = strNavLi
        Catch ex As Exception
            ' Errors are logged with the method name and the request URL, and the page carries on
            ' with an empty date list.
            objGenFunctions.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
