' Builds HTML fragments for an AJAX request page and writes them straight into the HTTP response.
' The four reimbursement methods each take from and to date strings in dd/MM/yyyy form and fall
' back to other dates when parsing fails. Each then fetches a DataTable from its own InsuranceBLL
' query and renders one numbered nine-column table row per record. They differ only in that query
' and in the eighth column heading. INS_DASHBOARD renders a chart block that counts procedure
' requests by INC_CLOSE status, then loads surgery and pre-approval lists for the same range.
' Every method collects its markup in a StringBuilder and calls Response.Write once, as the last
' step of its Try block, so an exception is logged and that method sends no output at all.
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports CASCylaZa
Imports System.IO
Imports System.Web
Imports System.Web.UI

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page
#Region "Master Functions"

#Region "Re-Imbursement"
    ''' <summary>
    ''' Renders the reimbursement table from GetReimbursementStatus for the fdte..tdte range, with
    ''' "Receive Date" as the eighth heading. The caller gets nothing back; the markup goes into the
    ''' response, or only a log entry is made on failure.
    ''' </summary>
    Private Sub ReimbursementStatus(ByVal fdte As String, ByVal tdte As String)
        Dim g As New GenFunction
        Dim dtt As New DataTable
        Dim obj As New InsuranceBLL
        Dim str As New StringBuilder
        ' Both dates start at DateTime.MinValue and are only replaced through ConvertToDate or the
        ' fallbacks below.
        Dim reqDate As New DateTime(0001, 1, 1)
        Dim tReqDate As New DateTime(0001, 1, 1)
        Dim sno As Integer = 0

        Try
            ' When ConvertToDate reports failure for the from date, the range starts today
            ' instead.
            If g.ConvertToDate(fdte, reqDate, "dd/MM/yyyy") = False Then
                reqDate = Date.Today
            End If
            ' An unparseable to date falls back to the from date, which may itself be today,
            ' giving a one-day range rather than an open one.
            If g.ConvertToDate(tdte, tReqDate, "dd/MM/yyyy") = False Then
                tReqDate = reqDate
            End If

            g.ConvertToDate(fdte, reqDate, "dd/MM/yyyy")
            g.ConvertToDate(tdte, tReqDate, "dd/MM/yyyy")
            ' The returned DataTable must expose RI_NO, RID_DATE, pt_no, ptc_ptname, billno,
            ' billdate, RID_RECVDDATE and RID_DUEDATE. A missing column makes dr(...) throw inside
            ' the loop, which aborts the whole fragment.
            dtt = obj.GetReimbursementStatus(reqDate, tReqDate)
            ' The outer wrapper, hidden side tab and scrolling div are opened here and closed by
            ' the four closing div lines after the table.
            str.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            str.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            str.AppendLine("   " & vbTab & "<div id='DivEclaimUpload'   >")
            str.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            str.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            str.AppendLine("     <tbody>")
            str.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            ' Nine header cells. The "No Data Found" row later spans colspan 9 to match this
            ' count.
            str.AppendLine("        <td><b>SI#</b></td>  ")
            str.AppendLine("        <td><b>Reimbursement No</b></td>")
            str.AppendLine("        <td><b>Reimbursement date</b></td>")
            str.AppendLine("        <td><b>Patient No</b></td>")
            str.AppendLine("        <td><b>Patient Name</b></td>")
            str.AppendLine("        <td><b>Bill No</b></td>")
            str.AppendLine("        <td><b>Bill Date</b></td>")
            str.AppendLine("        <td><b>Receive Date</b></td>")
            str.AppendLine("        <td><b>Due Date</b></td>")
            str.AppendLine("      </tr>                ")
            ' Select() with no filter returns every row in table order, so the on-screen order is
            ' whatever the BLL query produced.
            For Each dr As DataRow In dtt.Select()
                ' sno serves both as the 1-based serial number in the first column and as the row
                ' counter. For example, three records give 1, 2 and 3, and sno ends at 3.
                sno = sno + 1
                str.AppendLine("<tr>")
                str.AppendLine("<td>" & sno & "</td>")
                ' Every cell value passes through HtmlText before it is concatenated into the
                ' markup; only the serial number is written directly.
                str.AppendLine("<td>" & HtmlText(dr("RI_NO")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_DATE")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("pt_no")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("ptc_ptname")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("billno")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("billdate")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_RECVDDATE")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_DUEDATE")) & "</td>")
                str.AppendLine("</tr>")
            Next
            ' sno is still 0 only when the loop saw no rows, so the table then shows a single
            ' placeholder row instead of an empty body.
            If sno = 0 Then
                str.AppendLine("<tr style='cursor:default'>")
                str.AppendLine("<td colspan='9' style='text-align:left'>No Data Found !</td>")
                str.AppendLine("</tr>")
            End If
            str.AppendLine("        </tbody></table>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            ' Output is written only after the whole string is built, so a failure anywhere above
            ' leaves the response without a half-built table.
            Response.Write(str.ToString())

        Catch ex As Exception
            ' The log entry carries the method name from reflection, the exception message and the
            ' raw request URL. The exception is not rethrown, so the caller cannot tell failure
            ' from an empty write.
            g.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Same rendering and date handling as ReimbursementStatus, but the rows come from
    ''' GetReimbursementStatus1 and the eighth heading reads "Check Date". That column is still
    ''' filled from RID_RECVDDATE.
    ''' </summary>
    Private Sub ReimbursementStatus1(ByVal fdte As String, ByVal tdte As String)
        Dim g As New GenFunction
        Dim dtt As New DataTable
        Dim obj As New InsuranceBLL
        Dim str As New StringBuilder
        Dim reqDate As New DateTime(0001, 1, 1)
        Dim tReqDate As New DateTime(0001, 1, 1)
        Dim sno As Integer = 0

        Try
            If g.ConvertToDate(fdte, reqDate, "dd/MM/yyyy") = False Then
                reqDate = Date.Today
            End If
            If g.ConvertToDate(tdte, tReqDate, "dd/MM/yyyy") = False Then
                tReqDate = reqDate
            End If

            g.ConvertToDate(fdte, reqDate, "dd/MM/yyyy")
            g.ConvertToDate(tdte, tReqDate, "dd/MM/yyyy")
            ' Only this call differs from the other reimbursement methods; the column names read
            ' in the loop are the same, so this query must return them too.
            dtt = obj.GetReimbursementStatus1(reqDate, tReqDate)
            str.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            str.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            str.AppendLine("   " & vbTab & "<div id='DivEclaimUpload'   >")
            str.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            str.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            str.AppendLine("     <tbody>")
            str.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            str.AppendLine("        <td><b>SI#</b></td>  ")
            str.AppendLine("        <td><b>Reimbursement No</b></td>")
            str.AppendLine("        <td><b>Reimbursement date</b></td>")
            str.AppendLine("        <td><b>Patient No</b></td>")
            str.AppendLine("        <td><b>Patient Name</b></td>")
            str.AppendLine("        <td><b>Bill No</b></td>")
            str.AppendLine("        <td><b>Bill Date</b></td>")
            ' The heading text is the only markup change in this method; the cell under it comes
            ' from RID_RECVDDATE.
            str.AppendLine("        <td><b>Check Date</b></td>")
            str.AppendLine("        <td><b>Due Date</b></td>")
            str.AppendLine("      </tr>                ")
            For Each dr As DataRow In dtt.Select()
                sno = sno + 1
                str.AppendLine("<tr>")
                str.AppendLine("<td>" & sno & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RI_NO")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_DATE")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("pt_no")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("ptc_ptname")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("billno")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("billdate")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_RECVDDATE")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_DUEDATE")) & "</td>")
                str.AppendLine("</tr>")
            Next
            If sno = 0 Then
                str.AppendLine("<tr style='cursor:default'>")
                str.AppendLine("<td colspan='9' style='text-align:left'>No Data Found !</td>")
                str.AppendLine("</tr>")
            End If
            str.AppendLine("        </tbody></table>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            Response.Write(str.ToString())

        Catch ex As Exception
            g.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Same rendering and date handling as ReimbursementStatus, with rows from
    ''' GetReimbursementStatus2 and "Acknowledge Date" as the eighth heading.
    ''' </summary>
    Private Sub ReimbursementStatus2(ByVal fdte As String, ByVal tdte As String)
        Dim g As New GenFunction
        Dim dtt As New DataTable
        Dim obj As New InsuranceBLL
        Dim str As New StringBuilder
        Dim reqDate As New DateTime(0001, 1, 1)
        Dim tReqDate As New DateTime(0001, 1, 1)
        Dim sno As Integer = 0

        Try
            If g.ConvertToDate(fdte, reqDate, "dd/MM/yyyy") = False Then
                reqDate = Date.Today
            End If
            If g.ConvertToDate(tdte, tReqDate, "dd/MM/yyyy") = False Then
                tReqDate = reqDate
            End If

            g.ConvertToDate(fdte, reqDate, "dd/MM/yyyy")
            g.ConvertToDate(tdte, tReqDate, "dd/MM/yyyy")
            ' This query must return the same eight column names the loop reads, or the row loop
            ' throws and nothing is written.
            dtt = obj.GetReimbursementStatus2(reqDate, tReqDate)
            str.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            str.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            str.AppendLine("   " & vbTab & "<div id='DivEclaimUpload'   >")
            str.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            str.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            str.AppendLine("     <tbody>")
            str.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            str.AppendLine("        <td><b>SI#</b></td>  ")
            str.AppendLine("        <td><b>Reimbursement No</b></td>")
            str.AppendLine("        <td><b>Reimbursement date</b></td>")
            str.AppendLine("        <td><b>Patient No</b></td>")
            str.AppendLine("        <td><b>Patient Name</b></td>")
            str.AppendLine("        <td><b>Bill No</b></td>")
            str.AppendLine("        <td><b>Bill Date</b></td>")
            ' The cell under this heading is filled from RID_RECVDDATE, as in the other three
            ' variants.
            str.AppendLine("        <td><b>Acknowledge Date</b></td>")
            str.AppendLine("        <td><b>Due Date</b></td>")
            str.AppendLine("      </tr>                ")
            For Each dr As DataRow In dtt.Select()
                sno = sno + 1
                str.AppendLine("<tr>")
                str.AppendLine("<td>" & sno & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RI_NO")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_DATE")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("pt_no")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("ptc_ptname")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("billno")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("billdate")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_RECVDDATE")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_DUEDATE")) & "</td>")
                str.AppendLine("</tr>")
            Next
            If sno = 0 Then
                str.AppendLine("<tr style='cursor:default'>")
                str.AppendLine("<td colspan='9' style='text-align:left'>No Data Found !</td>")
                str.AppendLine("</tr>")
            End If
            str.AppendLine("        </tbody></table>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            Response.Write(str.ToString())

        Catch ex As Exception
            g.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Same rendering and date handling as ReimbursementStatus, with rows from
    ''' GetReimbursementStatus3 and "Return Date" as the eighth heading.
    ''' </summary>
    Private Sub ReimbursementStatus3(ByVal fdte As String, ByVal tdte As String)
        Dim g As New GenFunction
        Dim dtt As New DataTable
        Dim obj As New InsuranceBLL
        Dim str As New StringBuilder
        Dim reqDate As New DateTime(0001, 1, 1)
        Dim tReqDate As New DateTime(0001, 1, 1)
        Dim sno As Integer = 0

        Try
            If g.ConvertToDate(fdte, reqDate, "dd/MM/yyyy") = False Then
                reqDate = Date.Today
            End If
            If g.ConvertToDate(tdte, tReqDate, "dd/MM/yyyy") = False Then
                tReqDate = reqDate
            End If

            g.ConvertToDate(fdte, reqDate, "dd/MM/yyyy")
            g.ConvertToDate(tdte, tReqDate, "dd/MM/yyyy")
            ' Last of the four queries; the loop below reads the same fixed column set from its
            ' result.
            dtt = obj.GetReimbursementStatus3(reqDate, tReqDate)
            str.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            str.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            str.AppendLine("   " & vbTab & "<div id='DivEclaimUpload'   >")
            str.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            str.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            str.AppendLine("     <tbody>")
            str.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            str.AppendLine("        <td><b>SI#</b></td>  ")
            str.AppendLine("        <td><b>Reimbursement No</b></td>")
            str.AppendLine("        <td><b>Reimbursement date</b></td>")
            str.AppendLine("        <td><b>Patient No</b></td>")
            str.AppendLine("        <td><b>Patient Name</b></td>")
            str.AppendLine("        <td><b>Bill No</b></td>")
            str.AppendLine("        <td><b>Bill Date</b></td>")
            ' The eighth cell in each data row still comes from RID_RECVDDATE.
            str.AppendLine("        <td><b>Return Date</b></td>")
            str.AppendLine("        <td><b>Due Date</b></td>")
            str.AppendLine("      </tr>                ")
            For Each dr As DataRow In dtt.Select()
                sno = sno + 1
                str.AppendLine("<tr>")
                str.AppendLine("<td>" & sno & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RI_NO")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_DATE")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("pt_no")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("ptc_ptname")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("billno")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("billdate")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_RECVDDATE")) & "</td>")
                str.AppendLine("<td>" & HtmlText(dr("RID_DUEDATE")) & "</td>")
                str.AppendLine("</tr>")
            Next
            If sno = 0 Then
                str.AppendLine("<tr style='cursor:default'>")
                str.AppendLine("<td colspan='9' style='text-align:left'>No Data Found !</td>")
                str.AppendLine("</tr>")
            End If
            str.AppendLine("        </tbody></table>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            str.AppendLine(" </div>")
            Response.Write(str.ToString())

        Catch ex As Exception
            g.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Writes the chart of procedure requests by status for the Fdate..Tdate range, after also
    ''' loading the surgery and pre-approval requests for that range. Omitted dates mean today.
    ''' </summary>
    Private Sub INS_DASHBOARD(Optional ByVal Fdate As String = "", Optional ByVal Tdate As String = "")
        Dim dtProcedureRequest As DataTable
        Dim dtSurgeryRequest As DataTable
        Dim dtRoomTransferRequest As DataTable
        Dim reqDate As New DateTime
        Dim g As New GenFunction
        Dim ObjInsBll As New InsuranceBLL()
        dtProcedureRequest = New DataTable
        dtSurgeryRequest = New DataTable
        dtRoomTransferRequest = New DataTable
        Dim str As New StringBuilder
        Dim tReqDate As New DateTime
        Try
            ' An empty string, including the optional default, is replaced by today's date
            ' formatted as dd/MM/yyyy. It then goes through the same parse as a supplied date.
            If Fdate = "" Then

                Fdate = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            If Tdate = "" Then
                Tdate = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            ' Parsing uses the same dd/MM/yyyy pattern the defaults were formatted with, so
            ' omitted dates round-trip to today.
            g.ConvertToDate(Fdate, reqDate, "dd/MM/yyyy")
            g.ConvertToDate(Tdate, tReqDate, "dd/MM/yyyy")

            ' Equal dates pass, giving a single-day range. Only a from date strictly after the to
            ' date is rejected.
            If reqDate > tReqDate Then

                ' The Catch below handles this exception itself, so a reversed range only produces
                ' a log entry and no chart markup.
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            str.AppendLine(" <div id='div_Outer' style='background-color: #eaeaea;margin-right: 9%;position: absolute;top: 18%;left: 1%;right: 1%;'>")
            str.AppendLine("   <table>")
            str.AppendLine("       <tbody>")
            str.AppendLine("           <tr>")
            str.AppendLine("               <td style='width:23%'>")
            ' The literal "ALL" and empty-string arguments are passed as they stand; the returned
            ' table is only used for its INC_CLOSE values below.
            dtProcedureRequest = ObjInsBll.GetProcedureRequests(reqDate, tReqDate, "ALL", "", "", "", "", "ALL", "ALL")

            str.AppendLine("<chart caption='Procedure Request' xAxisName='Status' ")
            str.AppendLine(" yAxisName='No.of Procedure Request' labelDisplay='Rotate' slantLabels='1'  >")
            ' Each status bar is the count of rows matching one INC_CLOSE code. For example, 4
            ' rows with N, 2 with S and none with Y give Pending 4, Sent 2 and Completed 0. Rows
            ' with any other code are not counted in any bar.
            Dim pendingRows() As DataRow = dtProcedureRequest.Select("INC_CLOSE='N'")
            If pendingRows.Length > 0 Then
                ' Both branches emit a set element, so the chart always has all three bars even
                ' when a status has no rows.
                str.AppendLine("<set label='Pending' value='" & pendingRows.Length & "' link='http://fusioncharts.com' />")
            Else
                str.AppendLine("<set label='Pending' value='0' link='http://fusioncharts.com' />")
            End If
            Dim sentRows() As DataRow = dtProcedureRequest.Select("INC_CLOSE='S'")
            If sentRows.Length > 0 Then
                str.AppendLine("<set label='Sent' value='" & sentRows.Length & "' link='http://fusioncharts.com' />")
            Else
                str.AppendLine("<set label='Sent' value='0' link='http://fusioncharts.com' />")
            End If
            ' 'Y' rows are shown as Completed. The three filters use distinct codes, so no row is
            ' counted twice.
            Dim completedRows() As DataRow = dtProcedureRequest.Select("INC_CLOSE='Y'")
            If completedRows.Length > 0 Then
                str.AppendLine("<set label='Completed' value='" & completedRows.Length & "' link='http://fusioncharts.com' />")
            Else
                str.AppendLine("<set label='Completed' value='0' link='http://fusioncharts.com' />")
            End If
            ' The chart element sits in the first of three 23%-wide cells; the other two cells are
            ' emitted empty.
            str.AppendLine("</chart> ")
            str.AppendLine("               </td>")
            str.AppendLine("               <td style='width:23%'>")
            str.AppendLine("               </td>")
            str.AppendLine("               <td style='width:23%'>")
            str.AppendLine("               </td>")
            str.AppendLine("           </tr>")
            str.AppendLine("       </tbody>")
            str.AppendLine("   </table>")
            str.AppendLine("</div>")
            ' Every call gets the range as the already parsed reqDate and tReqDate.
            dtSurgeryRequest = ObjInsBll.GetSurgeryRequests("ALL", "", "", "", "", reqDate, tReqDate, "", "")

            ' This result, like dtSurgeryRequest, is loaded before the write. A failure in either
            ' query therefore sends the method to the Catch, and the already-built chart is never
            ' written.
            dtRoomTransferRequest = ObjInsBll.GetPreapprovalRequestList(reqDate, tReqDate, "ALL", "", "", "")
            ' The single write happens only after all three BLL calls have returned.
            Response.Write(str.ToString())
        Catch ex As Exception
            ' Logged the same way as the reimbursement methods and not rethrown, so a bad date
            ' range or a failed query yields an empty response from this method.
            g.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
End Class
