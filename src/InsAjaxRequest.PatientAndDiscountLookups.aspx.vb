Imports System.Web
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports System.IO.File
Imports System.Text
Imports System.Reflection
Imports System.Text.RegularExpressions




Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Looks up rejection categories whose code contains the typed word and writes them as a
    ''' clickable list. Each item calls InsertCatCode with the code first and the description
    ''' second. Only the code text is highlighted.
    ''' </summary>
    Private Sub INSGetCatCode(ByVal sWord As String)
        Dim objInsuranceBLL As New InsuranceBLL
        Dim dt As New DataTable
        Dim strHtml As New StringBuilder()

       
        Try
            ' Single quotes are doubled before the text goes into the LIKE clause, and both sides
            ' are upper-cased so the match ignores case.
            dt = objInsuranceBLL.RejectionCategoryofBillsettlement("D", "S", "Upper(Rjc_Code)  LIKE '%" & sWord.ToUpper().Replace("'", "''") & "%' ")
            ' The opening tag is written only when rows exist. The closing test below must stay in
            ' step with it, or an empty result would send unbalanced tags.
            If (dt.Rows.Count > 0 And Not IsNothing(dt)) Then
                strHtml.AppendLine("<Ul>")
            End If

            ' An empty table writes nothing at all, with no "not found" entry.
            For Each dr As DataRow In dt.Rows
                ' The word is escaped so it matches literally when highlighting: a dot, bracket or
                ' plus sign stands for itself.
                strHtml.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertCatCode('" & JsArg(dr("Code")) & "','" & JsArg(dr("Description")) & "');" & Chr(34) & ">" & HighlightMatch(dr("Code").ToString(), Regex.Escape(sWord), sWord) & "</a></li>")
            Next

            ' This matches the opening test above, so zero rows send an empty string rather than a
            ' bare "<Ul>".
            If dt.Rows.Count > 0 Then

                strHtml.AppendLine("</Ul>")
            End If

            ' The list is written in one piece after the loop, so a failure on any row sends
            ' nothing.
            Response.Write(strHtml.ToString())
        Catch ex As Exception
            ' Failures go only to the log file, so the caller receives an empty response.
            Dim objGenFun As New GenFunction
            ' The exception is swallowed after logging. The method name comes from reflection, so
            ' it stays right if this logging block is copied into another method.
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' The raw word goes to the data layer unescaped, while the highlight uses a regex-escaped
    ''' copy. FillRelation takes the description first and the code second, which is the reverse of
    ''' InsertCatCode.
    ''' </summary>
    Private Sub IT_GetRelation(ByVal sword As String)
        Dim objITBLL As New InsuranceBLL
        Dim dt As New DataTable
        Dim strHtml As New StringBuilder()
        Try
            dt = objITBLL.GetRelation(sword)
            If dt.Rows.Count > 0 Then
                strHtml.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    strHtml.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:FillRelation('" & JsArg(dr("REC_DESC")) & "','" & JsArg(dr("RE_CODE")) & "'  );" & Chr(34) & ">" & HighlightMatch(dr("REC_DESC").ToString(), Regex.Escape(sword), sword) & "</a></li>")
                Next
                strHtml.AppendLine("</Ul>")
            Else
                strHtml.AppendLine("<Ul>")
                strHtml.AppendLine("<li><a><span style='color:red'>No Items Found </span></a></li>")
                strHtml.AppendLine("</Ul>")
            End If
            ' Exactly one write happens per call, either the list or the not-found item.
            Response.Write(strHtml.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' This has the same shape as IT_GetRelation, on the Descr and code columns. InsertSpeciality
    ''' also receives the description before the code.
    ''' </summary>
    Private Sub GetSpeciality(ByVal sword As String)
        Dim objITBLL As New InsuranceBLL
        Dim dt As New DataTable
        Dim strHtml As New StringBuilder()
        Try
            dt = objITBLL.GetSpeciality(sword)
            If dt.Rows.Count > 0 Then
                strHtml.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    strHtml.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertSpeciality('" & JsArg(dr("Descr")) & "','" & JsArg(dr("code")) & "'  );" & Chr(34) & ">" & HighlightMatch(dr("Descr").ToString(), Regex.Escape(sword), sword) & "</a></li>")
                Next
                strHtml.AppendLine("</Ul>")
            Else
                strHtml.AppendLine("<Ul>")
                strHtml.AppendLine("<li><a><span style='color:red'>No Items Found </span></a></li>")
                strHtml.AppendLine("</Ul>")
            End If
            Response.Write(strHtml.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Patients are listed by number, with that number highlighted and the encoded name shown in
    ''' italics after it. FillPatient receives the name, number, sex code and date of birth, in that
    ''' order.
    ''' </summary>
    Private Sub IT_GetPatient(ByVal sword As String)
        Dim objITBLL As New InsuranceBLL
        Dim objGenFun As New GenFunction
        Dim dt As New DataTable
        ' d is filled by ConvertToDate and reused for every row. It is read only right after a
        ' successful conversion, so a value left from an earlier row is never used.
        Dim d As Date
        Dim strHtml As New StringBuilder()
        Try
            dt = objITBLL.GetPatient(sword)
            If dt.Rows.Count > 0 Then
                strHtml.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    Dim strDOB As String = ""
                    ' A null date of birth becomes an empty string before it reaches FillPatient.
                    strDOB = If(IsDBNull(dr("PTD_DOB")), "", dr("PTD_DOB").ToString)
                    If (strDOB.Trim().Length > 0) Then
                        ' If the date cannot be parsed, the raw database text is passed on
                        ' unchanged.
                        If (objGenFun.ConvertToDate(strDOB, d, "dd/MM/yyyy ") = True) Then
                            ' After a successful parse the date is written as day/month/year with
                            ' InvariantCulture, so any time part is dropped. For example, a birth
                            ' date of 5 March 2020 reaches FillPatient as "05/03/2020".
                            strDOB = d.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    End If
                    ' The name is HTML-encoded here because it is output directly, outside
                    ' HighlightMatch.
                    strHtml.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:FillPatient('" & JsArg(dr("PTC_PTNAME")) & "','" & JsArg(dr("PT_NO")) & "','" & JsArg(dr("PTC_SEX")) & "','" & JsArg(strDOB) & "');" & Chr(34) & ">" & HighlightMatch(dr("PT_NO").ToString(), Regex.Escape(sword), sword) & "<i style=" & Chr(34) & "padding-left:10px;" & Chr(34) & "> " & HttpUtility.HtmlEncode(dr("PTC_PTNAME").ToString()) & "</i></a></li>")
                Next
                strHtml.AppendLine("</Ul>")
            Else
                strHtml.AppendLine("<Ul>")
                strHtml.AppendLine("<li><a><span style='color:red'>No Items Found </span></a></li>")
                strHtml.AppendLine("</Ul>")
            End If
            Response.Write(strHtml.ToString())
        Catch ex As Exception
            ' This reuses the GenFunction made at the top of the method instead of creating a new
            ' one, as the other lookups do.
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Any code other than M, F or T maps to "Other", including an empty or null code.
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        ' Under VB's default binary Option Compare, the match is case-sensitive, so "m" falls
        ' through to "Other".
        Select Case GenderCode
            Case "M"
                Return "Male"

            Case "F"
                Return "Female"

            Case "T"
                Return "Transgender"

            ' This gives the same result as Case Else. It is listed on its own only to name the
            ' code explicitly.
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function

    ''' <summary>
    ''' Each match is replaced by the typed word rather than the matched text, so the displayed case
    ''' follows the input. For example, text "ABC12" with word "c1" gives
    ''' "AB&lt;span&gt;c1&lt;/span&gt;2". All text outside the spans is HTML-encoded.
    ''' </summary>
    Private Function HighlightMatch(ByVal text As String, ByVal pattern As String, ByVal word As String) As String
        ' Callers pass pattern already put through Regex.Escape, so the search is literal, and
        ' word is the unescaped text shown in the span.
        Dim sb As New StringBuilder()
        ' last is the index just past the previous match. It is where the next unhighlighted piece
        ' begins.
        Dim last As Integer = 0
        ' An empty pattern matches at every position with zero length, so only empty spans are
        ' inserted and the text reads unchanged.
        For Each m As Match In Regex.Matches(text, pattern, RegexOptions.IgnoreCase)
            ' The gap before the match is encoded piece by piece. For example, with text "a&b" and
            ' word "&", the output is "a", then a span holding "&amp;", then "b".
            sb.Append(HttpUtility.HtmlEncode(text.Substring(last, m.Index - last)))
            sb.Append("<span style='color:red'>" & HttpUtility.HtmlEncode(word) & "</span>")
            ' This moves past the matched characters so that they are not copied a second time.
            last = m.Index + m.Length
        Next
        ' Whatever follows the last match, or the whole text when nothing matched, is encoded and
        ' appended.
        sb.Append(HttpUtility.HtmlEncode(text.Substring(last)))
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The filter defaults to empty. An empty filter still goes to LoadDiscountAuthority, and
    ''' highlighting then changes nothing. InsertAuthority receives the description first and the
    ''' code second.
    ''' </summary>
    Private Sub GetDiscAuthority(Optional ByVal sFilterConditions As String = "")
        Dim objITBLL As New InsuranceBLL
        Dim dt As New DataTable
        Dim strHtml As New StringBuilder()
        Try
            ' The same string serves as the filter passed to the data layer and as the highlight
            ' word.
            dt = objITBLL.LoadDiscountAuthority(sFilterConditions)
            If dt.Rows.Count > 0 Then

                strHtml.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    strHtml.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertAuthority('" & JsArg(dr("DAC_DESC")) & "','" & JsArg(dr("DA_CODE")) & "'  );" & Chr(34) & ">" & HighlightMatch(dr("DAC_DESC").ToString(), Regex.Escape(sFilterConditions), sFilterConditions) & "</a></li>")
                Next
                strHtml.AppendLine("</Ul>")
            Else
                strHtml.AppendLine("<Ul>")
                ' The empty message here reads "No list Found", not the "No Items Found" used by
                ' the other lookups, so page script that tests this text must allow for both.
                strHtml.AppendLine("<li><a><span style='color:red'>No list Found </span></a></li>")
                strHtml.AppendLine("</Ul>")
            End If
            Response.Write(strHtml.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            ' As in the other lookups, a failure leaves the response empty and is recorded only in
            ' the log.
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' This mirrors GetDiscAuthority on the discount category columns, with DCC_DESC highlighted
    ''' and InsertCategory called with the description and then DC_CODE.
    ''' </summary>
    Private Sub GetDiscCategory(Optional ByVal sFilterConditions As String = "")
        Dim objITBLL As New InsuranceBLL
        Dim dt As New DataTable
        Dim strHtml As New StringBuilder()
        Try
            dt = objITBLL.LoadDiscountCategory(sFilterConditions)
            If dt.Rows.Count > 0 Then

                strHtml.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    strHtml.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertCategory('" & JsArg(dr("DCC_DESC")) & "','" & JsArg(dr("DC_CODE")) & "'  );" & Chr(34) & ">" & HighlightMatch(dr("DCC_DESC").ToString(), Regex.Escape(sFilterConditions), sFilterConditions) & "</a></li>")
                Next
                strHtml.AppendLine("</Ul>")
            Else
                strHtml.AppendLine("<Ul>")
                ' An empty result gives a single non-clickable red item, the same as
                ' GetDiscAuthority.
                strHtml.AppendLine("<li><a><span style='color:red'>No list Found </span></a></li>")
                strHtml.AppendLine("</Ul>")
            End If
            Response.Write(strHtml.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            ' The exception is logged with the raw request URL and is not rethrown, so the caller
            ' gets an empty body.
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
