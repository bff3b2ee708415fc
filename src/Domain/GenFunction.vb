Imports System.Configuration
Imports System.Globalization
Imports System.IO

Namespace Cylaza.Mediware.CAS.Domain

    Public Class GenFunction

        ''' <summary>
        ''' Parses text in the given format. On failure it returns False and leaves dResult as it
        ''' was, so callers can set a default first.
        ''' </summary>
        Public Function ConvertToDate(ByVal sText As String, ByRef dResult As Date, ByVal sFormat As String) As Boolean
            Dim dParsed As Date
            If Date.TryParseExact(sText, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dParsed) Then
                dResult = dParsed
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Formats a date column value; DBNull or Nothing gives "".
        ''' </summary>
        Public Function GetDateString(ByVal oValue As Object, ByVal sFormat As String) As String
            If oValue Is Nothing OrElse IsDBNull(oValue) Then Return ""
            Return CDate(oValue).ToString(sFormat, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Appends the message and the exception to the day's log file in the folder that the
        ''' LogFolder setting names.
        ''' </summary>
        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, Optional ByVal sModule As String = "", Optional ByVal sUser As String = "")
            Dim sFolder As String = Path.Combine(HttpRuntime.AppDomainAppPath, ConfigurationManager.AppSettings("LogFolder"))
            Directory.CreateDirectory(sFolder)
            File.AppendAllText(Path.Combine(sFolder, "Log_" & Date.Today.ToString("yyyyMMdd") & ".txt"),
                               Date.Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & sModule & " " & sUser & " " & sMessage & Environment.NewLine & Convert.ToString(ex) & Environment.NewLine)
        End Sub

    End Class

End Namespace
