' Builds HTML fragments for an EMR screen and writes them straight into the response, as part of
' the InsAjaxRequest page class. EMR_LoadPatientInfo looks up one patient by number. It reads
' hospital settings for the photo folder and emits a header block with photo, identity, gender and
' birth date, age, mobile number and a toolbar of image buttons. The visit number and date from
' the request are carried into hidden inputs. EMR_GetDateTime writes the server's current date and
' time as two spans. Neither method returns a value, and a failure while loading the patient is
' logged instead of thrown.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports Cylaza.Mediware.CAS.Domain
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Domain.EMRBLL
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Core
Imports System.Globalization
Imports System.Reflection
Imports Cylaza.Mediware.CAS.Common
Imports System.Text

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    Private Sub EMR_LoadPatientInfo(ByVal sPatientNo As String)

        Dim oDT_Patient As DataTable
        Dim objGenFunction As GenFunction
        Dim objHospitalSettings As HospitalSettingsDto
        Dim objPatientBLL As New PatientBLL
        Dim sbPatientInfo As StringBuilder
        Dim objSettingsBLL As SettingsBLL = New SettingsBLL()
        ' Left unassigned on purpose: VB treats Nothing as equal to "" in the checks below, so the
        ' first age part gets no leading comma.
        Dim sAge As String

        objHospitalSettings = New HospitalSettingsDto
        oDT_Patient = New DataTable
        sbPatientInfo = New StringBuilder
        objGenFunction = New GenFunction

        Try
            objHospitalSettings = objSettingsBLL.GetHospitalSettings
            ' Only the patient number is used as a filter, and only row 0 of the result is read;
            ' an empty result exits before anything is written, so the caller receives an empty
            ' response.
            oDT_Patient = objPatientBLL.GetPatientById(sPatientNo, "", "", "", "")

            If oDT_Patient.Rows.Count = 0 Then Exit Sub

            ' Zero parts of the age are skipped, so ages of 2, 0 and 5 give "2 Years, 5 Days",
            ' and an all-zero age leaves the age div empty.
            If oDT_Patient.Rows(0).Item("PTN_YEARAGE") > 0 Then
                sAge = oDT_Patient.Rows(0).Item("PTN_YEARAGE") & " Years"
            End If

            If oDT_Patient.Rows(0).Item("PTN_MONTHAGE") > 0 Then
                If sAge <> "" Then sAge = sAge & ", "
                sAge = sAge & oDT_Patient.Rows(0).Item("PTN_MONTHAGE") & " Months"
            End If

            If oDT_Patient.Rows(0).Item("PTN_DAYAGE") > 0 Then
                If sAge <> "" Then sAge = sAge & ", "
                sAge = sAge & oDT_Patient.Rows(0).Item("PTN_DAYAGE") & " Days"
            End If


            ' The outer div opens here and closes at the final AppendLine; the img tag is spread
            ' over several AppendLine calls and is closed by the style line after the src choice.
            sbPatientInfo.AppendLine("<div id='divPatDG' style='width:100%;margin-bottom: 20px;'>")
            sbPatientInfo.AppendLine(" <img  id='PatimgPhoto' class='LGShadow LGBorder' ")


            If Not IsDBNull(oDT_Patient.Rows(0).Item("PatientPhoto")) Then
                ' The photo URL is WebImagePath, a backslash, the PatientPhoto folder and the
                ' stored file name, attribute-encoded as one string.
                sbPatientInfo.AppendLine("src='" & HttpUtility.HtmlAttributeEncode(objHospitalSettings.WebImagePath & "\PatientPhoto\" & oDT_Patient.Rows(0).Item("PatientPhoto").ToString) & "'")
            Else
                sbPatientInfo.AppendLine("src='../Img/nophoto.png'")
            End If

            sbPatientInfo.AppendLine("style='padding: 4px;border-color: rgb(168, 168, 168);margin-bottom: 5px;height:88px;float:left; margin-right:10px' align='middle'>")
            ' Database text fields are HTML-encoded, while the age, gender and date text are
            ' written as they are.
            sbPatientInfo.AppendLine("<div id='lblPatId' style='color: rgb(255, 0, 41);'>" & HttpUtility.HtmlEncode(oDT_Patient.Rows(0).Item("PT_NO").ToString) & "</div>")
            ' Periods are stripped from the title before ". " is added, so a title of "MR." or
            ' "MR" both become "Mr. " ahead of the name once ProperCase capitalizes each word.
            sbPatientInfo.AppendLine("  <div id='lblPatName' style='font-weight: bold;color: rgb(11, 172, 248);'>" & HttpUtility.HtmlEncode(StrConv(oDT_Patient.Rows(0).Item("PTC_TITLE").ToString.Replace(".", "") & ". " & oDT_Patient.Rows(0).Item("PTC_PTNAME"), VbStrConv.ProperCase)) & " </div>")

            If Not IsDBNull(oDT_Patient.Rows(0).Item("PTD_DOB")) Then
                ' With a birth date the line reads gender, a comma, then the date as dd/MM/yyyy;
                ' without one only the gender is shown.
                sbPatientInfo.AppendLine(" <div id='lblPatDOB'>" & GetGender(oDT_Patient.Rows(0).Item("PTC_SEX")) & ", " & objGenFunction.GetDateString(oDT_Patient.Rows(0).Item("PTD_DOB"), "dd/MM/yyyy") & "</div>")
            Else
                sbPatientInfo.AppendLine(" <div id='lblPatDOB'>" & GetGender(oDT_Patient.Rows(0).Item("PTC_SEX")) & "</div>")
            End If
            sbPatientInfo.AppendLine(" <div id='lblPatAge'>" & sAge & "</div>")
            sbPatientInfo.AppendLine("<div id='lblPatContact' style=''>" & HttpUtility.HtmlEncode(oDT_Patient.Rows(0).Item("PTC_MOBILE").ToString) & "</div>   ")
            sbPatientInfo.AppendLine(" </div>")
            ' The same photo check sets the toolbar margin: with no photo the toolbar gets a 30px
            ' top margin.
            If Not IsDBNull(oDT_Patient.Rows(0).Item("PatientPhoto")) Then
                sbPatientInfo.AppendLine("<div id='divPatientToolBar'>")
            Else
                sbPatientInfo.AppendLine("<div id='divPatientToolBar' style='margin-top:30px'>")
            End If


            sbPatientInfo.AppendLine(" <div style='float:right;'>")
            ' Every toolbar button shares the PToolClick class and is told apart only by its id.
            sbPatientInfo.AppendLine("  <img src='../img/Info.png' id='btnToolInfo' class='NewButton PToolClick' title='Patient Information' />")
            sbPatientInfo.AppendLine("  <img src='../img/LabResult.png' id='btnToolLab' class='NewButton PToolClick' title='Lab Result'/>")
            sbPatientInfo.AppendLine("  <img src='../img/PatientLog.png' id='btnToolPLog' class='NewButton PToolClick' title='Patient Log' />")
            sbPatientInfo.AppendLine(" <img src='../img/Attach.png' id='btnToolAttach' class='NewButton PToolClick' title='Attach Documents' />")
            sbPatientInfo.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatment' class='NewButton PToolClick' title='Treatment Summary' />")
            sbPatientInfo.AppendLine(" <img src='../img/Comments.png' id='btnToolComments' class='NewButton PToolClick' title='Remarks on Patient' />")

            ' The visit number and date come from the request collection and are attribute-encoded
            ' before being placed in the hidden values.
            sbPatientInfo.AppendLine("<input type='hidden' id='hdnVisitNo' value='" & HttpUtility.HtmlAttributeEncode(Request("VisitSlno")) & "'/>")
            sbPatientInfo.AppendLine("<input type='hidden' id='hdnVisitDate' value='" & HttpUtility.HtmlAttributeEncode(Request("VisitDate")) & "'/>")

            sbPatientInfo.AppendLine(" </div>")

            sbPatientInfo.AppendLine("</div>")
            ' The fragment is written in a single call after it is fully built, so an exception
            ' partway through writes nothing.
            Response.Write(sbPatientInfo.ToString)

        Catch ex As Exception
            ' Records the method name, the message and the raw URL; the exception is swallowed, so
            ' the page still completes with no fragment.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub
    Private Sub EMR_GetDateTime()
        Dim sb As String = ""

        ' Invariant culture keeps English day and month names whatever the server culture is; the
        ' pattern gives a two-digit day, the full weekday, the short month and a four-digit year.
        sb = "<span id='spnServerDate' class='ServerDate'>" & DateTime.Today.ToString("dd dddd, MMM yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</span>"
        ' The time uses a 12-hour clock with AM/PM and a trailing space; Now is read separately
        ' from Today, so near midnight the two spans can show different days.
        sb = sb & "<span style='margin-left:15px;' id='spnServerTime' class='ServerTime'>" & DateTime.Now.ToString("hh:mm:ss tt ", System.Globalization.CultureInfo.InvariantCulture) & "</span> "

        Response.Write(sb)

    End Sub

End Class
