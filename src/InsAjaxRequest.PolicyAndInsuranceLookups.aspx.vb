' Serves autocomplete lookups for an AJAX request page. Each private routine takes a typed search
' word, asks InsuranceBLL or DoctorBLL for matching rows, and writes an HTML unordered list
' straight to the response. Every list item is an anchor whose onclick calls a client-side Insert
' function. The row values in that call go through JsArg, and the visible name goes through
' HighlightMatch with the raw search word. The class implements IRequiresSessionState because the
' doctor and customer lookups read Session("HoCode"), and each routine logs its own failures
' through GenFunction instead of throwing.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI

Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Text
Imports System.Text.RegularExpressions


Partial Class InsAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "Fill Initial AllData"

    ''' <summary>
    ''' Lists the rows GetRejCat returns for the word. Choosing one calls InsertCategory with that
    ''' row's RSC_DESC and RS_CODE.
    ''' </summary>
    Private Sub FB_GetCATList(ByVal sWord As String)
        Dim blconfig As New InsuranceBLL()
        Dim dt As New DataTable()
        Dim r As DataRow
        Dim lsthtmlCustomerData As New StringBuilder
        Dim objGeneralFunctions As GenFunction

        Try
            ' The word is upper-cased and single quotes are doubled before it reaches the data
            ' layer, so a typed o'brien is sent as O''BRIEN, the SQL form of a quote inside a
            ' string literal. HighlightMatch still receives the unaltered o'brien.
            dt = blconfig.GetRejCat(sWord.ToUpper().Replace("'", "''"))
            ' The Ul wrapper is opened only when rows exist, and the matching check further down
            ' closes it under the same condition. An empty result therefore writes an empty string
            ' rather than an empty list, and every other routine here follows the same pattern.
            If dt.Rows.Count > 0 And IsNothing(dt) = False Then
                lsthtmlCustomerData.AppendLine("<Ul>")
            End If
            For Each r In dt.Rows
                ' Only the display text is highlighted. The arguments of the onclick call carry
                ' the plain column values, wrapped by JsArg so they sit inside the single-quoted
                ' JavaScript literals.
                lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertCategory('" & JsArg(r("RSC_DESC")) & "','" & JsArg(r("RS_CODE")) & "');"">" & HighlightMatch(r("RSC_DESC").ToString, sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                lsthtmlCustomerData.AppendLine("</Ul>")
            End If
            ' The response is written once, after the whole list is built, so an exception thrown
            ' mid-loop sends no partial markup, only a log entry.
            Response.Write(lsthtmlCustomerData.ToString)

        Catch ex As Exception
            objGeneralFunctions = New GenFunction()
            ' The log entry records the failing routine's name, the exception message and the raw
            ' request URL. Execution then ends normally with nothing written.
            objGeneralFunctions.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Policy lookup scoped by insurer and TPA codes. Choosing an item calls InsertPolicy with
    ''' name, code and POC_TYPE.
    ''' </summary>
    Private Sub FB_GetPolicyList(ByVal InsCode As String, ByVal sWord As String, ByVal TpaCode As String)
        Dim blconfig As New InsuranceBLL()
        Dim dt As New DataTable()
        Dim r As DataRow
        Dim lsthtmlCustomerData As New StringBuilder
        Dim objGeneralFunctions As GenFunction

        Try
            ' The fourth GetPolicy argument is passed as an empty string in both policy routines.
            dt = blconfig.GetPolicy(InsCode, TpaCode, sWord.ToUpper().Replace("'", "''"), "")
            If dt.Rows.Count > 0 And IsNothing(dt) = False Then
                lsthtmlCustomerData.AppendLine("<Ul>")
            End If
            For Each r In dt.Rows
                lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPolicy('" & JsArg(r("POC_NAME")) & "','" & JsArg(r("PO_CODE")) & "','" & JsArg(r("POC_TYPE")) & "');"">" & HighlightMatch(r("POC_NAME").ToString, sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                lsthtmlCustomerData.AppendLine("</Ul>")
            End If
            Response.Write(lsthtmlCustomerData.ToString)

        Catch ex As Exception
            objGeneralFunctions = New GenFunction()
            objGeneralFunctions.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same GetPolicy query as FB_GetPolicyList but hands six scheme-related columns to
    ''' the client instead of three.
    ''' </summary>
    Private Sub FB_GetPolicyWithScheme(ByVal InsCode As String, ByVal sWord As String, ByVal Topup As String, ByVal Tpacode As String)
        Dim blconfig As New InsuranceBLL()
        Dim dt As New DataTable()
        Dim r, r1 As DataRow
        Dim lsthtmlCustomerData As New StringBuilder
        Dim objGeneralFunctions As GenFunction

        Try
            dt = blconfig.GetPolicy(InsCode, Tpacode, sWord.ToUpper().Replace("'", "''"), "")
            If dt.Rows.Count > 0 And IsNothing(dt) = False Then
                lsthtmlCustomerData.AppendLine("<Ul>")
            End If
            ' Only an exact "Y" picks InsertPolicytop. Values such as "y" or an empty string fall
            ' to InsertPolicy. Both branches pass the same six columns in the same order, so the
            ' flag changes only which client function receives them.
            If Topup = "Y" Then
                For Each r In dt.Rows
                    lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPolicytop('" & JsArg(r("POC_NAME")) & "','" & JsArg(r("PO_CODE")) & "','" & JsArg(r("SCC_DESC")) & "','" & JsArg(r("sc_code")) & "','" & JsArg(r("SCC_VALIDATEDEPTMAXLIMIT")) & "','" & JsArg(r("SCN_VALIDITYDAYS")) & "');"">" & HighlightMatch(r("POC_NAME").ToString, sWord) & "</a></li>")
                Next
            Else
                For Each r1 In dt.Rows
                    lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPolicy('" & JsArg(r1("POC_NAME")) & "','" & JsArg(r1("PO_CODE")) & "','" & JsArg(r1("SCC_DESC")) & "','" & JsArg(r1("sc_code")) & "','" & JsArg(r1("SCC_VALIDATEDEPTMAXLIMIT")) & "','" & JsArg(r1("SCN_VALIDITYDAYS")) & "');"">" & HighlightMatch(r1("POC_NAME").ToString, sWord) & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then
                lsthtmlCustomerData.AppendLine("</Ul>")
            End If
            Response.Write(lsthtmlCustomerData.ToString)

        Catch ex As Exception
            objGeneralFunctions = New GenFunction()
            objGeneralFunctions.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Doctor lookup. It builds its own filter text instead of passing the word as a separate
    ''' argument.
    ''' </summary>
    Private Sub FB_GetDoctorList(ByVal sWord As String)
        Dim objDoctorBLL As New DoctorBLL
        Dim dt As New DataTable
        Dim lsthtmlCustomerData As New StringBuilder
        Dim r As DataRow
        Dim objGeneralFunctions As GenFunction

        Try
            ' The leading and trailing % make this a contains match, and the ROWNUM condition caps
            ' the result at 50 rows. For example, ali becomes Upper(A.DOC_NAME) LIKE '%ALI%' AND
            ' ROWNUM <=50. Doubling the quotes is what keeps a name like O'Neil from ending the
            ' literal early.
            dt = objDoctorBLL.GetDatatable("  Upper(A.DOC_NAME)  LIKE '%" + sWord.ToUpper.Replace("'", "''") + "%' AND ROWNUM <=50 ", Session("HoCode"), "", "")

            If dt.Rows.Count > 0 And IsNothing(dt) = False Then
                lsthtmlCustomerData.AppendLine("<Ul>")
            End If
            For Each r In dt.Rows
                ' The columns read here are DocName and DoCode, not the DOC_NAME used in the
                ' filter, so the data layer is expected to alias them.
                lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & JsArg(r("DocName")) & "','" & JsArg(r("DoCode")) & "');"">" & HighlightMatch(r("DocName").ToString, sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                lsthtmlCustomerData.AppendLine("</Ul>")
            End If
            Response.Write(lsthtmlCustomerData.ToString)


        Catch ex As Exception
            objGeneralFunctions = New GenFunction()
            objGeneralFunctions.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' CustType defaults to an empty string and is passed to GetCustomer unchanged together with
    ''' the session's HoCode.
    ''' </summary>
    Private Sub FB_GetCustomerList(ByVal sWord As String, Optional ByVal CustType As String = "")
        Dim blconfig As New InsuranceBLL()
        Dim dt As New DataTable()
        Dim r As DataRow
        Dim lsthtmlCustomerData As New StringBuilder

        Dim objGeneralFunctions As GenFunction
        Try
            dt = blconfig.GetCustomer(sWord.ToUpper().Replace("'", "''"), Session("HoCode"), CustType)
            If dt.Rows.Count > 0 And IsNothing(dt) = False Then
                lsthtmlCustomerData.AppendLine("<Ul>")
            End If

            For Each r In dt.Rows
                ' A null CUC_BLACKLISTED is treated as "N", and only an exact "Y" gets the orange
                ' Black Listed badge. Both branches call InsertCustomer with the same two values,
                ' so the badge is purely visual and does not stop the customer being picked.
                If IIf(IsDBNull(r("CUC_BLACKLISTED")), "N", r("CUC_BLACKLISTED")) = "Y" Then
                    lsthtmlCustomerData.AppendLine("<li><a  href='javascript:void(0)' onclick=""javascript:InsertCustomer('" & JsArg(r("CUC_NAME")) & "','" & JsArg(r("CU_CODE")) & "');"">" & HighlightMatch(r("CUC_NAME").ToString, sWord) & "<span style='padding: 0px;margin-left: 7px;border-radius: 20px;padding-left: 8px;padding-right: 9px;background-color: orangered;color: white;font-weight: bold;' class='Completed' >Black Listed<span></a></li>")
                Else
                    lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertCustomer('" & JsArg(r("CUC_NAME")) & "','" & JsArg(r("CU_CODE")) & "');"">" & HighlightMatch(r("CUC_NAME").ToString, sWord) & "</a></li>")
                End If

            Next
            If dt.Rows.Count > 0 Then
                lsthtmlCustomerData.AppendLine("</Ul>")
            End If


            Response.Write(lsthtmlCustomerData.ToString)

        Catch ex As Exception
            objGeneralFunctions = New GenFunction()
            objGeneralFunctions.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Insurance lookup under a TPA code. The empty third and fourth GetInsuranceList arguments
    ''' mean no topup flag and no insurer code, unlike FB_GetInsuranceWithOnlineValidation.
    ''' </summary>
    Private Sub FB_GetInsuranceList(ByVal TpaCode As String, ByVal sWord As String)
        Dim blconfig As New InsuranceBLL()
        Dim dt As New DataTable()
        Dim r As DataRow

        Dim lsthtmlCustomerData As New StringBuilder

        Dim objGeneralFunctions As GenFunction
        Try
            dt = blconfig.GetInsuranceList(TpaCode, sWord.ToUpper().Replace("'", "''"), "", "")
            If dt.Rows.Count > 0 And IsNothing(dt) = False Then
                lsthtmlCustomerData.AppendLine("<Ul>")
            End If
            For Each r In dt.Rows

                ' Passes NAME and CODE to InsertInsurance, the same two-argument pattern used for
                ' the other simple lookups.
                lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInsurance('" & JsArg(r("NAME")) & "','" & JsArg(r("CODE")) & "');"">" & HighlightMatch(r("NAME").ToString, sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                lsthtmlCustomerData.AppendLine("</Ul>")
            End If
            Response.Write(lsthtmlCustomerData.ToString)

        Catch ex As Exception
            objGeneralFunctions = New GenFunction()
            objGeneralFunctions.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same query as FB_GetInsuranceList. The only difference is that it sends the PAYER
    ''' column instead of CODE, and to InsertInsurancePayer.
    ''' </summary>
    Private Sub FB_GetInsuranceListpayer(ByVal TpaCode As String, ByVal sWord As String)
        Dim blconfig As New InsuranceBLL()
        Dim dt As New DataTable()
        Dim r As DataRow

        Dim lsthtmlCustomerData As New StringBuilder

        Dim objGeneralFunctions As GenFunction
        Try
            dt = blconfig.GetInsuranceList(TpaCode, sWord.ToUpper().Replace("'", "''"), "", "")
            If dt.Rows.Count > 0 And IsNothing(dt) = False Then
                lsthtmlCustomerData.AppendLine("<Ul>")
            End If
            For Each r In dt.Rows

                lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInsurancePayer('" & JsArg(r("NAME")) & "','" & JsArg(r("PAYER")) & "');"">" & HighlightMatch(r("NAME").ToString, sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                lsthtmlCustomerData.AppendLine("</Ul>")
            End If
            Response.Write(lsthtmlCustomerData.ToString)

        Catch ex As Exception
            objGeneralFunctions = New GenFunction()
            objGeneralFunctions.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Insurance lookup that forwards the topup flag and insurer code to the data layer. It then
    ''' keeps either only TYPE 'H' rows or only the others, and sends validation and
    ''' member-id-format columns to the client.
    ''' </summary>
    Private Sub FB_GetInsuranceWithOnlineValidation(ByVal TpaCode As String, ByVal sWord As String, ByVal Topup As String, ByVal Incode As String, ByVal HospInsu As String)
        Dim blconfig As New InsuranceBLL()
        Dim dt As New DataTable()
        Dim dt1 As New DataTable()
        Dim r, r1 As DataRow

        Dim lsthtmlCustomerData As New StringBuilder

        Dim objGeneralFunctions As GenFunction
        Try
            dt = blconfig.GetInsuranceList(TpaCode, sWord.ToUpper().Replace("'", "''"), Topup, Incode)
            ' HospInsu "Y" keeps rows whose TYPE is 'H'. Any other value keeps the rows whose TYPE
            ' differs from 'H'.
            If HospInsu = "Y" Then
                ' The Length check is needed because CopyToDataTable throws when given no rows.
                ' When nothing matches, dt1 stays the empty table created at its declaration, so
                ' the list checks below see zero rows and write an empty string.
                If dt.Select("TYPE='H'", "").Length > 0 Then
                    dt1 = dt.Select("TYPE='H'", "").CopyToDataTable
                End If
            Else
                If dt.Select("TYPE<>'H'", "").Length > 0 Then
                    dt1 = dt.Select("TYPE<>'H'", "").CopyToDataTable
                End If
            End If
            If dt1.Rows.Count > 0 And IsNothing(dt1) = False Then
                lsthtmlCustomerData.AppendLine("<Ul>")
            End If

            ' As in FB_GetPolicyWithScheme, an exact "Y" routes to InsertInsurancetop. Both
            ' branches send NAME, CODE, Validnreq and inc_memidformat in the same order.
            If Topup = "Y" Then
                For Each r In dt1.Rows
                    lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInsurancetop('" & JsArg(r("NAME")) & "','" & JsArg(r("CODE")) & "','" & JsArg(r("Validnreq")) & "','" & JsArg(r("inc_memidformat")) & "');"">" & HighlightMatch(r("NAME").ToString, sWord) & "</a></li>")
                Next
            Else
                For Each r1 In dt1.Rows
                    lsthtmlCustomerData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInsurance('" & JsArg(r1("NAME")) & "','" & JsArg(r1("CODE")) & "','" & JsArg(r1("Validnreq")) & "','" & JsArg(r1("inc_memidformat")) & "');"">" & HighlightMatch(r1("NAME").ToString, sWord) & "</a></li>")
                Next
            End If
            ' Both list checks here test the filtered dt1 rather than dt, so rows removed by the
            ' TYPE filter never open the list.
            If dt1.Rows.Count > 0 Then
                lsthtmlCustomerData.AppendLine("</Ul>")
            End If
            Response.Write(lsthtmlCustomerData.ToString)

        Catch ex As Exception
            objGeneralFunctions = New GenFunction()
            objGeneralFunctions.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region
End Class
