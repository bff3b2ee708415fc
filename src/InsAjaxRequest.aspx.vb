Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Math
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext
Imports System.Web.Caching
Imports System.Web.Security
Imports System.Reflection
Imports System.IO
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Domain.InsuranceBLL
Imports System.Drawing.Printing
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Web.Services.WebService
Imports System.Web.Services.WebMethodAttribute
Imports System.Web.Script.Serialization
Imports System.Web.Services.Protocols
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Core.Enumerations.Reports

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Decimal format string fetched from InsuranceBLL at the start of each signed-in request;
    ''' ASP.NET builds a new page object per request, so the value never carries over from another
    ''' request.
    ''' </summary>
    Dim decimalformate As String = ""

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Single entry point for the AJAX calls: the ReqType parameter picks one handler, and that
    ''' handler writes its HTML fragment straight into the response. Parameters are read through
    ''' Request(...), which looks in the query string, then the form, cookies and server variables,
    ''' so GET and POST callers both work. A ReqType that matches no Case writes nothing, leaving an
    ''' empty response body.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim myGenFunction As New GenFunction
        Dim objInsBll As New InsuranceBLL
        ' Len of a missing session value is 0, so a request without a UserCode in the session
        ' falls to the Else and gets only the plain text "Session Expired." instead of any
        ' fragment.
        If Len(Session("UserCode")) > 0 Then
            ' Fetched before dispatch on every signed-in request, whether or not the chosen
            ' handler goes on to use it.
            decimalformate = objInsBll.FormatDecimal()
            Try
                ' ReqType values are matched exactly; the list mixes hyphen and underscore
                ' spellings, such as "INS-GetTPA" and "INS_GetTPAName", and each must be sent as
                ' written.
                Select Case Request("ReqType")
                    Case "EMR-LoadPatientInfo"
                        EMR_LoadPatientInfo(Request("pt_no"))
                    Case "EMR-GetDateTime"
                        EMR_GetDateTime()
                    Case "ApproedReqPRO"
                        INS_ApprovedProRequests(Request("FDate"), Request("Tdate"), Request("Status"), Request("InsCmpny"), Request("tpa"))
                    Case "PSRequestPRO"
                        ' The first branch runs whenever FDate is present, even as an empty
                        ' string, because the IsNot Nothing test alone makes the Or true. Only a
                        ' request with no FDate at all reaches the Else, which also blanks the
                        ' page and patient-number arguments.
                        If (Request("FDate") = "") = False Or Request("FDate") IsNot Nothing Then
                            INS_PSRequestPRO(Request("FDate"), Request("TDate"), Request("Status"), Request("TPA"), Request("Insurance"), Request("Doctor"), Request("page"), Request("ptno"), Request("FilterBy"))
                        Else
                            INS_PSRequestPRO("", "", Request("Status"), Request("TPA"), Request("Insurance"), Request("Doctor"), "", "", Request("FilterBy"))
                        End If
                    Case "PSRequestSUR"
                        INS_PSRequestSUR(Request("Status"), Request("TPA"), Request("Insurance"), Request("Doctor"), Request("FDate"), Request("TDate"), Request("FilterBy"), Request("ptno"))
                    Case "PARequest"
                        ' This case reads the start date from the parameter "Date", not from
                        ' "FDate" as the other lists do.
                        INS_PreRequest(Request("Date"), Request("TDate"), Request("Status"), Request("FilterBy"))
                    Case "INS-GetTPA"
                        FB_GetTPAList(Request("Word"))
                    Case "INS-GetCAT"
                        FB_GetCATList(Request("Word"))
                    Case "INS-GetInsurance"
                        FB_GetInsuranceList(Request("TpaCode"), Request("Word"))
                    Case "INS-GetInsuranceWithPayer"
                        FB_GetInsuranceListpayer(Request("TpaCode"), Request("Word"))
                    Case "INS-GetTPAwithpayer"
                        FB_GetTPAListPayer(Request("Word"))
                    Case "INS-GetInsuranceWithOnlineValidation"
                        FB_GetInsuranceWithOnlineValidation(Request("TpaCode"), Request("Word"), Request("TopUp"), Request("Incode"), Request("HospInsu"))
                    Case "INS-GetPolicy"
                        FB_GetPolicyList(Request("InsCode"), Request("Word"), Request("TpaCode"))
                    Case "INS-GetPolicyWithScheme"
                        FB_GetPolicyWithScheme(Request("InsCode"), Request("Word"), Request("TopUp"), Request("TpaCode"))
                    Case "INS-GetDoctor"
                        FB_GetDoctorList(Request("Word"))
                    Case "INS-GetCustomer"
                        FB_GetCustomerList(Request("Word"), Request("CustType"))
                    Case "INS_GetInsuranceAsTable"
                        INS_GetInsuranceAsTable(Request("TPA"))
                    Case "INS_GetPolicyAsTable"
                        INS_GetPolicyAsTable(Request("InsCode"), Request("TpaCode"))
                    Case "PREAPPROVAL"
                        INS_PREAPPROVAL(Request("Tdate"), Request("Fdate"), Request("Status"), Request("InsCmpny"), Request("tpa"), Request("ptno"))
                    Case "INS-GetBedNo"
                        INS_GetBedNo(Request("Word"))
                    Case "INS_GetRespectiveBedNo"
                        INS_GetRespectiveBedNo(Request("patientNo"))
                    Case "ReimbursementStatus"
                        ReimbursementStatus(Request("FDate"), Request("TDate"))
                    Case "ReimbursementStatus1"
                        ReimbursementStatus1(Request("FDate"), Request("TDate"))
                    Case "ReimbursementStatus2"
                        ReimbursementStatus2(Request("FDate"), Request("TDate"))
                    Case "ReimbursementStatus3"
                        ReimbursementStatus3(Request("FDate"), Request("TDate"))
                    Case "INS-GetDiagnosisList"
                        INS_GetDiagnosisList(Request("Docode"), Request("Vsc_slno"), Request("Pattype"), Request("IpNo"), Request("PtNo"))
                    Case "Dashboard"
                        INS_DASHBOARD(Request("FDate"), Request("TDate"))
                    Case "INS_DashBoardPSRequestPRO"
                        ' Same presence test as the PSRequestPRO case: only a missing FDate takes
                        ' the Else, which drops page and patient number as well.
                        If (Request("FDate") = "") = False Or Request("FDate") IsNot Nothing Then
                            INS_DashBoardPSRequestPRO(Request("FDate"), Request("TDate"), Request("Status"), Request("TPA"), Request("Insurance"), Request("page"), Request("ptno"), Request("FilterBy"))
                        Else
                            INS_DashBoardPSRequestPRO("", "", Request("Status"), Request("TPA"), Request("Insurance"), "", "", Request("FilterBy"))
                        End If
                    Case "INS_DashBoardPSRequestSUR"
                        INS_DashBoardPSRequestSUR(Request("Status"), Request("TPA"), Request("Insurance"), Request("Doctor"), Request("FDate"), Request("TDate"), Request("FilterBy"))
                    Case "INS_DashBoardPreRequest"
                        INS_DashBoardPreRequest(Request("FDate"), Request("TDate"), Request("Status"), Request("FilterBy"))
                    Case "EC_GetDetailsOfFiles"
                        EC_GetDetailsOfFiles(Request("FDate"), Request("TDate"))
                    Case "EC_GetDetailsOfNotAttendedFiles"
                        EC_GetDetailsOfNotAttendedFiles(Request("FDate"), Request("TDate"))
                    Case "INS-GetTPAForChart"
                        FB_GetTPAForChart(Request("Word"))
                    Case "INS-GetInsuranceForChart"
                        FB_GetInsuranceListForChart(Request("TpaCode"), Request("Word"))
                    Case "INS-GetInsList"
                        INS_GetInsList(Request("Word"))
                    Case "EC_HoldedResubmittedBills"
                        ' company and tpa are read from the query string only, so values posted in
                        ' a form body are ignored here, while FDate and TDate may come from either
                        ' place.
                        EC_HoldedResubmittedBills(Request("FDate"), Request("TDate"), Request.QueryString("company"), Request.QueryString("tpa"))
                    Case "EC_HoldedSubmittedBills"
                        EC_HoldedSubmittedBills(Request("FDate"), Request("TDate"), Request.QueryString("company"), Request.QueryString("tpa"))
                    Case "EC_GetDetailsOfAttendedFiles"
                        EC_GetDetailsOfAttendedFiles(Request("FDate"), Request("TDate"))
                    Case "INS_GetTPAName"
                        INS_TPANameList(Request("sWord"), Request("TopUp"))
                    Case "INS_GetScheme"
                        INS_SchemeList(Request("sWord"), Request("TopUp"))
                    Case "INS_GetinOrganisation"
                        INS_inOrganisationList(Request("sWord"), Request("TopUp"))
                    Case "Ins_PatInsurances"
                        Ins_PatInsurances(Request("sWord"), Request("Pt_no"), Request("Ins_Slno"))
                    Case "EC_GetClaimBills"
                        INS_GetClaimBills(Request("FDate"), Request("TDate"))
                    Case "EC_GetClaimFiles"
                        INS_GetClaimFiles(Request("FDate"), Request("TDate"))
                    Case "INS_Reimbursment"
                        ' Parameter names differ here (Fdte, Tdte). The literal "ALL" goes in the
                        ' seventh position and the client's Filter value in the eighth; the tests
                        ' show Filter=A or R hiding one of the two tables.
                        INS_Reimbursment(Request("Fdte"), Request("Tdte"), Request("ptno"), Request("ptname"), Request("Billno"), Request("Billtype"), "ALL", Request("Filter"))
                    Case "INS-GetCatCode"
                        INSGetCatCode(Request("Word"))
                    Case "HOS_INS-GetRelation"
                        IT_GetRelation(Request("Word"))
                    Case "HOS_INS-GetPatient"
                        IT_GetPatient(Request("Word"))
                    Case "INS-GetDoctr"
                        INS_GetDoctor(Request("Word"), Request("spCode"))

                    Case "INS-GetSpe"
                        GetSpeciality(Request("Word"))

                    Case "INS-GetDiscAuthority"
                        GetDiscAuthority(Request("Word"))

                    Case "INS-GetDiscCategory"
                        GetDiscCategory(Request("Word"))
                End Select

            Catch ex As Exception
                ' An exception that escapes a handler is logged with the raw URL and nothing is
                ' written to the client, so the caller sees only what had been written before the
                ' failure.
                myGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
            End Try
        Else
            Response.Write("Session Expired.")
        End If
    End Sub

    ''' <summary>
    ''' Builds a table of a patient's insurances, leaving out the entry whose serial number equals
    ''' Ins_Slno. The table has five columns: TPA, company, policy, policy or card number, expiry.
    ''' </summary>
    Private Sub Ins_PatInsurances(sWord As String, pt_no As String, Ins_Slno As String)

        Dim dtInsDet As New DataTable
        Dim i As Integer
        Dim myGenFunction As New GenFunction
        Dim objpatbll As New PatientBLL
        Dim objInsbal As New InsuranceBLL
        Dim strOutput As String = ""
        Try
            ' The lookup uses the patient number returned by PatientNumberConvert, not pt_no as
            ' received.
            dtInsDet = objInsbal.LoadInsuranceDetails(objpatbll.PatientNumberConvert(pt_no), "")
            ' A Nothing table and an empty table both give the "Insurance Details Not Found."
            ' message in place of a grid.
            If (Not IsNothing(dtInsDet)) AndAlso dtInsDet.Rows.Count > 0 Then

                strOutput = "<div  style='overflow:auto;border: 1px solid #888888;'>"
                strOutput = strOutput + ("<table id='_tbl_inspolicies' class='mdl_rigt_cntnt_table CommonTable' cellspacing='0' cellpadding='0' style=' font-size:14.5px !important;width:100%;padding:1px;margin-top:0px; height:100%;colour:black; border:none;'>")
                strOutput = strOutput + ("<tr class='' > ")
                strOutput = strOutput + (" <th class='' > ")
                strOutput = strOutput + ("<span>" & "TPA" & "</span>")
                strOutput = strOutput + ("</th>")
                strOutput = strOutput + (" <th class=''' > ")
                strOutput = strOutput + ("<span>" & "Insurance" & "</span>")
                strOutput = strOutput + ("</th>")
                strOutput = strOutput + ("<th class='' >")
                strOutput = strOutput + ("<span>" & "Policy" & "</span>")
                strOutput = strOutput + ("</th>")
                strOutput = strOutput + ("<th class='' >")
                strOutput = strOutput + ("<span>" & "Policy/Card No" & "</span>")
                strOutput = strOutput + ("</th>")
                strOutput = strOutput + ("<th class='' >")
                strOutput = strOutput + ("<span>" & "Expiry date" & "</span></th>")
                strOutput = strOutput + (" </tr>")

                Dim TpaName As String
                ' Every data row below writes five cells in the same order as these five header
                ' columns.
                For i = 0 To dtInsDet.Rows.Count - 1

                    ' Rows whose INS_SLNO equals Ins_Slno are skipped, so that entry never appears
                    ' in the list.
                    If Ins_Slno <> dtInsDet.Rows(i)("INS_SLNO") Then

                        strOutput = strOutput + ("<tr title='' >")
                        TpaName = ""
                        ' A null TPA name becomes a single space, while the other null columns
                        ' below become empty strings. Non-null names are put into proper case,
                        ' e.g. "ABC HEALTH" becomes "Abc Health".
                        If Not IsDBNull(dtInsDet.Rows(i)("TPANAME")) Then
                            TpaName = StrConv(dtInsDet.Rows(i)("TPANAME"), VbStrConv.ProperCase)
                        Else
                            TpaName = " "
                        End If
                        strOutput = strOutput + "<td>" & HtmlText(TpaName) & "</td>"
                        ' The company cell also carries the row's INS_SLNO in a hidden input, so
                        ' the serial can be read back from the chosen row.
                        strOutput = strOutput + "<td id='inscompany'>" & HtmlText(If(IsDBNull(dtInsDet.Rows(i)("INSCOMPANY")), "", StrConv(dtInsDet.Rows(i)("INSCOMPANY"), VbStrConv.ProperCase))) & " <input type='hidden' id='_hidInslNo' value='" & HtmlText(dtInsDet.Rows(i)("INS_SLNO")) & "'/> </td>"
                        strOutput = strOutput + ("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HtmlText(If(IsDBNull(dtInsDet.Rows(i)("POLICYNAME")), "", StrConv(dtInsDet.Rows(i)("POLICYNAME"), VbStrConv.ProperCase))) & "</td>")
                        ' Policy numbers also go through ProperCase, so letters after the first of
                        ' each word lose their capitals, e.g. "ABC123" becomes "Abc123".
                        strOutput = strOutput + ("<td>" & HtmlText(If(IsDBNull(dtInsDet.Rows(i)("INS_POLICYNO")), "", StrConv(dtInsDet.Rows(i)("INS_POLICYNO"), VbStrConv.ProperCase))) & "</td>")
                        ' IND_PTO is written without the null check or case change that the other
                        ' cells get.
                        strOutput = strOutput + ("<td>" & HtmlText(dtInsDet.Rows(i)("IND_PTO")) & "</td>")
                        strOutput = strOutput + "</tr>"
                    End If
                Next
                strOutput = strOutput + ("</table>")
                strOutput = strOutput + "  </div>"
            Else
                strOutput = "<div style='margin-top:35px' class=''>Insurance Details Not Found.</div>"
            End If
            ' The whole fragment goes out in one Write at the end, so an exception while building
            ' rows sends nothing to the client and is only logged.
            Response.Write(strOutput)
        Catch ex As Exception
            myGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the autocomplete list of TPAs matching sWord. Topup picks the client function each
    ''' entry calls: "N" calls InsertTPAName and "Y" calls InsertTPANametop. Both receive the TPA
    ''' code, name, scheme and scheme code, in that order.
    ''' </summary>
    Private Sub INS_TPANameList(sWord As String, Topup As String)
        Dim myGenFunction As New GenFunction
        Dim objInsBll As New InsuranceBLL
        Dim dt1 As New DataTable
        Dim sbData As New StringBuilder
        Try
            dt1 = objInsBll.GetTPAName(sWord)
            ' The list wrapper is written only when rows exist, so no match gives an empty
            ' response. Any Topup other than "N" or "Y" still writes the wrapper, but no items.
            If dt1.Rows.Count > 0 Then
                sbData.AppendLine("<Ul>")
            End If
            For Each tpa As DataRow In dt1.Rows
                If Topup = "N" Then
                    ' Each value passes through JsArg before it goes inside the single-quoted
                    ' JavaScript arguments of the href. The visible text is the TPA name run
                    ' through HighlightMatch with the search word.
                    sbData.AppendLine("<li><a href=" & """" & "javascript:InsertTPAName('" & JsArg(tpa("TPACode")) & "','" & JsArg(tpa("TPAName")) & "','" & JsArg(tpa("SCHEME")) & "','" & JsArg(tpa("TPASchemeCode")) & "');" & """" & ">" & HighlightMatch(tpa("TPAName").ToString, sWord) & "</a></li>")
                ElseIf Topup = "Y" Then
                    sbData.AppendLine("<li><a href=" & """" & "javascript:InsertTPANametop('" & JsArg(tpa("TPACode")) & "','" & JsArg(tpa("TPAName")) & "','" & JsArg(tpa("SCHEME")) & "','" & JsArg(tpa("TPASchemeCode")) & "');" & """" & ">" & HighlightMatch(tpa("TPAName").ToString, sWord) & "</a></li>")
                End If
            Next
            If dt1.Rows.Count > 0 Then
                sbData.AppendLine("</Ul>")
            End If
            Response.Write(sbData.ToString())
        Catch ex As Exception
            myGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
