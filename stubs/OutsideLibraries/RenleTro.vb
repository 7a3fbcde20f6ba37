' Stand-in for the RenleTro library: AppLogger (appends timed lines to a log file beside the
' program) and SqlConnectionManager (reads database values with a default for null).
Imports System.IO

Namespace RenleTro.Logger

    Public Enum LogLevel
        Info
        [Error]
        Fatal
    End Enum

    Public NotInheritable Class AppLogger

        Private Shared ReadOnly mLock As New Object

        Public Shared Sub LogMsg(ByVal level As LogLevel, ByVal format As String, ByVal ParamArray args() As Object)
            Write(level, format, args)
        End Sub

        Public Shared Sub LogMsgUncond(ByVal level As LogLevel, ByVal format As String, ByVal ParamArray args() As Object)
            Write(level, format, args)
        End Sub

        ' Never throws: a message that cannot be formatted or written is dropped.
        Private Shared Sub Write(ByVal level As LogLevel, ByVal format As String, ByVal args() As Object)
            Try
                Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}", Now, level, String.Format(format, args))
                SyncLock mLock
                    File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenroVo.log"), line & Environment.NewLine)
                End SyncLock
            Catch
            End Try
        End Sub

    End Class

End Namespace

Namespace RenleTro.Data

    Public NotInheritable Class SqlConnectionManager

        Public Shared Function GetIntegerValue(ByVal value As Object, ByVal defaultValue As Integer) As Integer
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
            Return CInt(value)
        End Function

        Public Shared Function GetDateValue(ByVal value As Object, ByVal defaultValue As Date) As Date
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
            Return CDate(value)
        End Function

        Public Shared Function GetStringValue(ByVal value As Object, ByVal defaultValue As String, ByVal trim As Boolean) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
            Dim s As String = CStr(value)
            Return If(trim, s.Trim(), s)
        End Function

    End Class

End Namespace
