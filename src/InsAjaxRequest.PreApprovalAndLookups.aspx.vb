' Partial page methods that answer AJAX lookup requests by writing HTML fragments straight into
' the response. Each method asks the insurance business object for a DataTable, builds the whole
' fragment in a StringBuilder and writes it once at the end. If anything throws, the exception is
' logged with the method name and raw URL and nothing is written, so the caller receives an empty
' fragment. Two shared helpers HTML-encode cell values and mark search-term matches in the
' autocomplete lists. The pre-approval grid also builds attachment links from the hospital web
' path and a configured folder.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Serialization
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext
Imports System.Reflection.MethodInfo
Imports System.Reflection
Imports System.Configuration
Imports System.IO
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull into an empty string before encoding, so callers
    ''' can pass raw DataRow cells without null checks.
    ''' </summary>
    Private Shared Function HtmlText(ByVal value As Object) As String
        Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Returns the text HTML-encoded, with every case-insensitive occurrence of word wrapped in a
    ''' red span. For example, text "Al Noor" and word "noor" gives the encoded "Al " and then a
    ''' span holding "noor". After the match pos becomes 7 and the empty tail is appended. An empty
    ''' or null word skips matching and returns the plain encoded text.
    ''' </summary>
    Private Shared Function HighlightMatch(ByVal text As String, ByVal word As String) As String
        If String.IsNullOrEmpty(word) Then Return HtmlText(text)
        Dim sb As New System.Text.StringBuilder
        Dim pos As Integer = 0
        ' Matching runs on the raw text and each slice is encoded separately. Encoding first would
        ' shift the match indexes and could match inside entities such as &amp;.
        For Each m As Match In Regex.Matches(text, Regex.Escape(word), RegexOptions.IgnoreCase)
            ' Appends the unmatched slice between the end of the previous match and the start of
            ' this one.
            sb.Append(HtmlText(text.Substring(pos, m.Index - pos)))
            ' The span shows the search word as typed, not the matched slice, so its letter case
            ' follows the search term rather than the stored text.
            sb.Append("<span style='color:red'>").Append(HtmlText(word)).Append("</span>")
            ' Moves past the match so the next slice starts after it. Regex.Matches never returns
            ' overlapping matches, so pos only moves forward.
            pos = m.Index + m.Length
        Next
        ' Appends the tail after the last match. When there is no match, this is the whole text.
        sb.Append(HtmlText(text.Substring(pos)))
        Return sb.ToString()
    End Function
#Region "Insurance"

    ''' <summary>
    ''' Writes the pre-approval request grid for a date range and filters. Each row carries the
    ''' request, approval and extension figures, plus a cell of attachment links. fdate is the start
    ''' and tdate the end of the range. ptno is optional and is passed through as an empty string
    ''' when omitted.
    ''' </summary>
    Private Sub INS_PREAPPROVAL(ByVal tdate As String, ByVal fdate As String, ByVal status As String, ByVal insurance As String, ByVal tpa As String, Optional ByVal ptno As String = "")
        Dim dtFrom As DateTime
        Dim dtTo As DateTime
        Dim oFunction As New GenFunction
        Dim oIns As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dt As New DataTable
        Dim sBuilder As New Text.StringBuilder
        Dim iRowCount As Integer = 0
        Try
            ' Both dates are expected as day/month/year text. The same range is reused later for
            ' the attachment lookup of each row.
            oFunction.ConvertToDate(fdate, dtFrom, "dd/MM/yyyy")
            oFunction.ConvertToDate(tdate, dtTo, "dd/MM/yyyy")
            dt = oIns.GetPreapprovalRequestList(dtFrom, dtTo, status, insurance, tpa, ptno)
            sBuilder.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='width: 100%;' >")
            sBuilder.AppendLine("   	<div id='DivOutPatListPending'>")
            ' The header declares 24 columns. Each body row below must emit the same 24 cells in
            ' this order, or the columns will shift.
            sBuilder.AppendLine(" <table  id='TblPreApprovalList' width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable'  >")
            sBuilder.AppendLine("    <thead>")
            sBuilder.AppendLine("       <tr>")
            sBuilder.AppendLine("           <th>Sl#</th>")
            sBuilder.AppendLine("           <th>Patient ID</th>")
            sBuilder.AppendLine("           <th>Patient Name</th>")
            sBuilder.AppendLine("           <th>TPA</th>")
            sBuilder.AppendLine("           <th>Insurance</th>")
            sBuilder.AppendLine("           <th>Policy</th>")
            sBuilder.AppendLine("           <th>Policy/Card No.&nbsp</th>")
            sBuilder.AppendLine("           <th>Days</th>")
            sBuilder.AppendLine("           <th>Bed No</th>")
            sBuilder.AppendLine("           <th>Req.Date</th>")
            sBuilder.AppendLine("           <th style='text-align:right;'>Req.Amt</th>")
            sBuilder.AppendLine("           <th>Appr.Date</th>")
            sBuilder.AppendLine("           <th>Appr.Code</th>")
            sBuilder.AppendLine("           <th style='text-align:right;padding-right:1%;'>Appr.Amt</th>")
            sBuilder.AppendLine("           <th>Status</th>")
            sBuilder.AppendLine("           <th>Ext.Status</th>")
            sBuilder.AppendLine("           <th>Ext.Days</th>")
            sBuilder.AppendLine("           <th>Ext.Date</th>")
            sBuilder.AppendLine("           <th style='text-align:right;'>Ext.Amt</th>")
            sBuilder.AppendLine("           <th>Ext.Appr.Date</th>")
            sBuilder.AppendLine("           <th>Ext.Appr.Code</th>")
            sBuilder.AppendLine("           <th style='text-align:right;padding-right:1%;'>Ext.Appr.Amt</th>")
            sBuilder.AppendLine("           <th>Remarks</th>")
            sBuilder.AppendLine("           <th>Attachment File</th>")
            sBuilder.AppendLine("       </tr>")
            sBuilder.AppendLine("    </thead>")
            sBuilder.AppendLine("    <tbody>")



            ' With no rows, the response is the header and an empty tbody.
            If dt.Rows.Count > 0 Then
                For i As Integer = 0 To dt.Rows.Count - 1
                    ' This is a case-sensitive string comparison, so only the exact value
                    ' "Extended" gets the light-yellow row.
                    If dt.Rows.Item(i).Item("exstatus").ToString() = "Extended" Then
                        sBuilder.AppendLine("       <tr style='background-color:lightyellow;'>")
                    Else
                        sBuilder.AppendLine("       <tr>")
                    End If

                    ' The serial number is 1-based and comes from the loop index, not from the
                    ' data.
                    sBuilder.AppendLine("           <td>" + (i + 1).ToString() + "</td>")
                    ' vbProperCase capitalises the first letter of each word and lowercases the
                    ' rest. This also applies to identifiers, so "AB12X" shows as "Ab12x".
                    sBuilder.AppendLine("           <td>" + HtmlText(StrConv(dt.Rows.Item(i).Item("patientno").ToString(), vbProperCase)) + "</td>")
                    ' The title repeats the full value so that text cut off by the ellipsis style
                    ' can still be read on hover. Both copies are encoded because one sits inside
                    ' an attribute.
                    sBuilder.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" + HtmlText(StrConv(dt.Rows.Item(i).Item("patientname").ToString(), vbProperCase)) + "'>" + HtmlText(StrConv(dt.Rows.Item(i).Item("patientname").ToString(), vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" + HtmlText(StrConv(dt.Rows.Item(i).Item("tpa").ToString(), vbProperCase)) + "'>" + HtmlText(StrConv(dt.Rows.Item(i).Item("tpa").ToString(), vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" + HtmlText(StrConv(dt.Rows.Item(i).Item("insurance").ToString(), vbProperCase)) + "'>" + HtmlText(StrConv(dt.Rows.Item(i).Item("insurance").ToString(), vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" + HtmlText(StrConv(dt.Rows.Item(i).Item("PolicyName").ToString(), vbProperCase)) + "'>" + HtmlText(StrConv(dt.Rows.Item(i).Item("PolicyName").ToString(), vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" + HtmlText(StrConv(dt.Rows.Item(i).Item("PolicyNo").ToString(), vbProperCase)) + "'>" + HtmlText(StrConv(dt.Rows.Item(i).Item("PolicyNo").ToString(), vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(StrConv(dt.Rows.Item(i).Item("Days").ToString, vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(StrConv(dt.Rows.Item(i).Item("BedNo").ToString, vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(dt.Rows.Item(i).Item("ReqDate").ToString) + " </td>")
                    ' Val reads the leading number of the text and yields 0 for empty or
                    ' non-numeric input, so a missing amount still prints as a formatted zero.
                    sBuilder.AppendLine("           <td style='text-align:right;' >" + HtmlText(Format(Val(dt.Rows.Item(i).Item("PreReqAmt").ToString), decimalformate)) + "</td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(dt.Rows.Item(i).Item("ApprDate").ToString) + " </td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(StrConv(dt.Rows.Item(i).Item("Approvalcode").ToString, vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td style='text-align:right;padding-right:1%;' >" + HtmlText(Format(Val(dt.Rows.Item(i).Item("ApprovdAmt").ToString), decimalformate)) + "</td>")
                    sBuilder.AppendLine("           <td style='text-overflow: ellipsis;max-width: 70px;' title='" + HtmlText(StrConv(dt.Rows.Item(i).Item("status").ToString(), vbProperCase)) + "'>" + HtmlText(StrConv(dt.Rows.Item(i).Item("status").ToString, vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(StrConv(dt.Rows.Item(i).Item("Exstatus").ToString, vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(StrConv(dt.Rows.Item(i).Item("ExDays").ToString, vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(dt.Rows.Item(i).Item("ExReqDate").ToString) + " </td>")
                    sBuilder.AppendLine("           <td style='text-align:right;' >" + HtmlText(Format(Val(dt.Rows.Item(i).Item("ExPreReqAmt").ToString), decimalformate)) + "</td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(dt.Rows.Item(i).Item("ExApprDate").ToString) + " </td>")
                    sBuilder.AppendLine("           <td>" + HtmlText(StrConv(dt.Rows.Item(i).Item("ExApprovalcode").ToString, vbProperCase)) + "</td>")
                    sBuilder.AppendLine("           <td style='text-align:right;padding-right:1%;' >" + HtmlText(Format(Val(dt.Rows.Item(i).Item("ExApprovdAmt").ToString), decimalformate)) + "</td>")
                    sBuilder.AppendLine("           <td style='text-overflow: ellipsis;max-width: 100px;' title='" + HtmlText(StrConv(dt.Rows.Item(i).Item("Remarks").ToString, vbProperCase)) + "'>" + HtmlText(StrConv(dt.Rows.Item(i).Item("Remarks").ToString, vbProperCase)) + "</td>")
                    ' iRowCount is not changed anywhere in this method, so every row takes this
                    ' branch. Each row therefore queries the web path and its own attachment
                    ' files.
                    If iRowCount = 0 Then
                        ' The first cell of the first returned row is used as the base URL for
                        ' attachment links.
                        Dim oWebData As DataTable = oIns.Getweblink()
                        Dim dtphoto As New DataTable
                        Dim url As String
                        ' The thrown exception is caught by the outer Catch, which logs it. The
                        ' whole grid is then not written, not just this row's cell.
                        If IsDBNull(oWebData.Rows(0)(0)) Then
                            Throw New Exception("Field HOC_WEB_IMAGEPATH in hospital table is empty")
                        End If
                        url = oWebData.Rows(0)(0).ToString()
                        ' Attachments are looked up by the trimmed row serial number, the same
                        ' date range and the fixed category "Preapproval".
                        dtphoto = oIns.GetApproveFile_detl(Trim(CStr(dt.Rows(i).Item("slno"))), dtFrom, dtTo, "Preapproval")
                        sBuilder.AppendLine("<td style='width:5%;'>")
                        If dtphoto.Rows.Count > 0 Then

                            For j As Integer = 0 To dtphoto.Rows.Count - 1
                                If Not (IsDBNull(dtphoto.Rows(j).Item("IDC_FILEPATH"))) Then

                                    ' The folder comes from the PatientFileFolder setting. If the
                                    ' setting is absent, the default "PatientDocs/" is used. If it
                                    ' is empty, no folder segment is added. Otherwise a slash is
                                    ' appended, so the value "Docs" becomes "Docs/".
                                    Dim patientfolder As String = ConfigurationManager.AppSettings("PatientFileFolder")
                                    If (IsNothing(patientfolder)) Then
                                        patientfolder = "PatientDocs/"
                                    ElseIf (String.IsNullOrEmpty(patientfolder)) Then
                                        patientfolder = ""
                                    Else
                                        patientfolder += "/"
                                    End If
                                    ' The link is built from the web path, a slash, the folder,
                                    ' the raw patient number, "/PreApprovalRequest/" and the
                                    ' stored file name. It is encoded as a whole for the href. The
                                    ' file name also serves as the icon's tooltip.
                                    sBuilder.AppendLine("<a id='_a_claim' runat='server' href='" & HtmlText(url & "/" & patientfolder & dt.Rows(i).Item("patientno") & "/PreApprovalRequest/" & dtphoto.Rows(j).Item("IDC_FILEPATH")) & "' target='_blank'><img src='../img/attach_grey.png' title='" & HtmlText(dtphoto.Rows(j).Item("IDC_FILEPATH")) & "' style='width:20px'></a>")
                                End If
                            Next
                        End If
                        sBuilder.AppendLine("</td>")
                    Else
                        ' An empty placeholder cell keeps the 24-column layout when no attachment
                        ' cell is built.
                        sBuilder.AppendLine("      <td style='width:5%;'></td>")
                    End If
                    sBuilder.AppendLine("       </tr>")
                Next
            End If
            sBuilder.AppendLine("    </tbody>")
            sBuilder.AppendLine(" </table>")
            sBuilder.AppendLine("</div>")
            sBuilder.AppendLine("</div>")
            ' The response is written only after the whole table has been built, so a failure
            ' partway through writes nothing.
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            ' Errors are logged rather than rethrown. The caller sees an empty response with no
            ' error status.
            oFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a checkbox list of insurance companies for a TPA code. Each row has a hidden image
    ''' whose data-insCode attribute carries the company code for client-side use.
    ''' </summary>
    Private Sub INS_GetInsuranceAsTable(ByVal TPACode As String)
        Dim oFunction As New GenFunction
        Dim oIns As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dt As New DataTable
        Dim sBuilder As New Text.StringBuilder
        Dim sAttr As String = ""
        Dim iRowCnt As Integer = 0
        Try
            ' Only the TPA code is passed to the lookup. The other three filters are sent as empty
            ' strings.
            dt = oIns.GetInsuranceList(TPACode, "", "", "")
            sBuilder.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")
            sBuilder.AppendLine("   <h1>Insurance Companies</h1>")
            sBuilder.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
            sBuilder.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
            sBuilder.AppendLine("    <thead>")
            sBuilder.AppendLine("      <tr>")
            sBuilder.AppendLine("        <th><input type='checkbox' class='inschecAll'></th>")
            sBuilder.AppendLine("        <th>Insurance Name</th>")
            sBuilder.AppendLine("        <th></th>")
            sBuilder.AppendLine("      </tr>")
            sBuilder.AppendLine("     </thead>")
            sBuilder.AppendLine("     <tbody >")
            iRowCnt = 0
            For Each row As DataRow In dt.Rows
                iRowCnt = iRowCnt + 1
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td><input type='checkbox' class='chk'></td>")
                sBuilder.AppendLine("<td>" & HtmlText(row("NAME")) & "</td>")
                ' The code is HTML-encoded because it sits inside a single-quoted attribute.
                sAttr = "data-insCode='" & HtmlText(row("CODE")) & "' "
                sBuilder.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & sAttr & "></td>")
                sBuilder.AppendLine("</tr>")
            Next
            ' iRowCnt counts the emitted rows, so a single placeholder row replaces an empty body.
            If iRowCnt = 0 Then
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td colspan='14' style='text-align:center'>No Insurace companies !</td>")
                sBuilder.AppendLine("</tr>")
            End If

            sBuilder.AppendLine("        </tbody></table>")
            sBuilder.AppendLine("    </div>")
            sBuilder.AppendLine(" </div>")
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            oFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes the same checkbox table layout for the policies of an insurance company and TPA. It
    ''' reuses the element ids and class names of the insurance table.
    ''' </summary>
    Private Sub INS_GetPolicyAsTable(ByVal InsCode As String, ByVal TpaCode As String)
        Dim oFunction As New GenFunction
        Dim oIns As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dt As New DataTable
        Dim sBuilder As New Text.StringBuilder
        Dim sAttr As String = ""
        Dim iRowCnt As Integer = 0
        Try
            dt = oIns.GetPolicy(InsCode, TpaCode, "", "")
            sBuilder.AppendLine("<div id='DivDashBoardIP' class='LGShadow' >")
            sBuilder.AppendLine("   <h1>Insurance Policy</h1>")
            sBuilder.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
            sBuilder.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList' >")
            sBuilder.AppendLine("    <thead>")
            sBuilder.AppendLine("      <tr>")
            sBuilder.AppendLine("        <th><input type='checkbox' class='inschecAll'></th>")
            sBuilder.AppendLine("        <th>Policy Name</th>")
            sBuilder.AppendLine("        <th></th>")
            sBuilder.AppendLine("      </tr>")
            sBuilder.AppendLine("     </thead>")
            sBuilder.AppendLine("     <tbody >")
            iRowCnt = 0
            For Each row As DataRow In dt.Rows
                iRowCnt = iRowCnt + 1
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td><input type='checkbox' class='chk'></td>")
                sBuilder.AppendLine("<td>" & HtmlText(row("POC_NAME")) & "</td>")
                ' The policy code travels in the same data-insCode attribute that the insurance
                ' table uses for company codes.
                sAttr = "data-insCode='" & HtmlText(row("PO_CODE")) & "' "
                sBuilder.AppendLine("<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' " & sAttr & "></td>")
                sBuilder.AppendLine("</tr>")
            Next
            If iRowCnt = 0 Then
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td colspan='14' style='text-align:center'>No Insurace companies !</td>")
                sBuilder.AppendLine("</tr>")
            End If

            sBuilder.AppendLine("        </tbody></table>")
            sBuilder.AppendLine("    </div>")
            sBuilder.AppendLine(" </div>")
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            oFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes an autocomplete list of TPAs whose entries call InsertTPA with the TPA name and code.
    ''' The typed word is highlighted in each name.
    ''' </summary>
    Private Sub FB_GetTPAList(ByVal sWord As String)

        Dim oIns As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dtLst As New DataTable
        Dim sBuilder As New System.Text.StringBuilder
        Try
            ' The search text is uppercased and its single quotes doubled before the lookup.
            ' Highlighting below uses the original word, which works because HighlightMatch
            ' ignores case.
            dtLst = oIns.GetTPA(sWord.ToUpper.Replace("'", "''"))
            ' The list is opened whenever any row comes back, before the TYPE filter is applied.
            ' Rows of other types can therefore produce an empty list.
            If dtLst.Rows.Count > 0 And Not IsNothing(dtLst) Then sBuilder.AppendLine("<Ul>")
            ' Only rows whose TYPE is 'T' become entries.
            For Each row As DataRow In dtLst.Select("[TYPE]='T'")
                ' The name and code go through JsArg because they are placed inside single-quoted
                ' JavaScript arguments within a double-quoted onclick attribute.
                sBuilder.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTPA('" & JsArg(row("NAME")) & "','" & JsArg(row("CODE")) & "');"">" & HighlightMatch(row("NAME").ToString, sWord) & "</a></li>")
            Next
            If dtLst.Rows.Count > 0 Then sBuilder.AppendLine("</Ul>")
            ' Writes the list, or an empty string when the lookup returned no rows.
            Response.Write(sBuilder.ToString)
        Catch ex As Exception
            Dim ofn As New GenFunction
            ofn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes an autocomplete list of doctors matching the typed word, optionally filtered by spe,
    ''' for the hospital code held in session. Each entry calls InsertDoctor with the doctor name
    ''' and code.
    ''' </summary>
    Private Sub INS_GetDoctor(ByVal sWord As String, ByVal spe As String)
        Dim oFunction As New GenFunction
        Dim oIns As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dt As New DataTable
        Dim sBuilder As New Text.StringBuilder
        Try
            ' The hospital code is read from Session("HoCode"), so the list depends on the
            ' caller's session state.
            dt = oIns.GetDoctors(sWord, spe, CStr(Session("HoCode")))

            If dt.Rows.Count > 0 Then sBuilder.AppendLine("<Ul>")
            For Each row As DataRow In dt.Rows
                ' The call sits in the href itself rather than in an onclick handler. The doctor
                ' name is highlighted with the typed word.
                sBuilder.AppendLine("<li><a href=""javascript:InsertDoctor('" & JsArg(row("DOCNAME")) & "','" & JsArg(row("DOCODE")) & "');"">" & HighlightMatch(row("DOCNAME").ToString, sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then sBuilder.AppendLine("</Ul>")
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            oFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' A variant of FB_GetTPAList whose entries call InsertTPAPayer and pass the PAYER column
    ''' instead of CODE. The same quoting, TYPE filter and list-opening behaviour apply.
    ''' </summary>
    Private Sub FB_GetTPAListPayer(ByVal sWord As String)
        Dim oIns As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dtLst As New DataTable
        Dim sBuilder As New System.Text.StringBuilder
        Try
            dtLst = oIns.GetTPA(sWord.ToUpper.Replace("'", "''"))
            If dtLst.Rows.Count > 0 And Not IsNothing(dtLst) Then sBuilder.AppendLine("<Ul>")
            For Each row As DataRow In dtLst.Select("[TYPE]='T'")
                ' The PAYER value goes through JsArg like the name, because both are placed inside
                ' the single-quoted JavaScript call.
                sBuilder.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTPAPayer('" & JsArg(row("NAME")) & "','" & JsArg(row("PAYER")) & "');"">" & HighlightMatch(row("NAME").ToString, sWord) & "</a></li>")
            Next
            If dtLst.Rows.Count > 0 Then sBuilder.AppendLine("</Ul>")
            Response.Write(sBuilder.ToString)
        Catch ex As Exception
            Dim ofn As New GenFunction
            ofn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
