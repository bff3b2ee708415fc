Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The insurance data layer. The hospital settings are read here; the look-ups, the
    ''' request lists and the e-claim reports stand in the other InsuranceBLL files.
    ''' </summary>
    Partial Public Class InsuranceBLL

        Private ReadOnly objDb As New ClassDbFunctions

        ''' <summary>
        ''' The Format() pattern for amounts, from the hospital settings row.
        ''' </summary>
        Public Function FormatDecimal() As String
            Dim dt As DataTable = objDb.GetDataTable("SELECT HOC_DECIMALFORMAT FROM HOSPITAL")
            If dt.Rows.Count = 0 Then Return ""
            Return Convert.ToString(dt.Rows(0)("HOC_DECIMALFORMAT"))
        End Function

        Public Function Getweblink() As DataTable
            Return objDb.GetDataTable("SELECT HOC_WEB_IMAGEPATH FROM HOSPITAL")
        End Function

        ''' <summary>
        ''' INC_PERIODRANGE: how many days back a list starts when no from-date is given.
        ''' </summary>
        Public Function GetInsurancePeriodRange() As DataTable
            Return objDb.GetDataTable("SELECT INC_PERIODRANGE FROM HOSPITAL")
        End Function

        ''' <summary>
        ''' A code filter as the queries compare it: Nothing, "" and "ALL" (any case) give "",
        ''' which means no filter.
        ''' </summary>
        Private Shared Function FilterValue(ByVal sValue As String) As String
            If sValue Is Nothing Then Return ""
            sValue = sValue.Trim
            If sValue.Equals("ALL", StringComparison.OrdinalIgnoreCase) Then Return ""
            Return sValue
        End Function

    End Class

End Namespace
