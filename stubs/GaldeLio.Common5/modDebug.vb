' Stand-in for the maker's debug log (GaldeLio.Common5.modDebug): lines go to a log file while debug
' output is on (the /DEBUG switch given to InitDebug); Force lines and errors are always written.
Imports System.IO
Imports System.Runtime.CompilerServices

Public Module modDebug

    Public Enum DebugMode
        Normal = 0
        Force = 1
    End Enum

    Public Enum DebugIndent
        None = 0
    End Enum

    Public Class BRDebug

        Private Shared ReadOnly mLock As New Object
        Private Shared mLogFile As String = Path.Combine(Path.GetTempPath(), "GaldeLio.debug.log")

        ''' <summary>Normal while debug output is on, Force (errors only) while it is off.</summary>
        Public Shared Property DebugMode As DebugMode = DebugMode.Force

        Public Shared Sub InitDebug(logFile As String, args As List(Of String), showDebug As Boolean)
            If Not String.IsNullOrWhiteSpace(logFile) Then mLogFile = logFile
            DebugMode = If(showDebug, DebugMode.Normal, DebugMode.Force)
            Append("Debug started: " & String.Join(" ", args), DebugMode.Normal, DebugIndent.None)
        End Sub

        Public Shared Sub Append(text As String)
            Append(text, DebugMode.Normal, DebugIndent.None)
        End Sub

        Public Shared Sub Append(text As String, mode As DebugMode, indent As DebugIndent)
            If mode < DebugMode Then Return
            SyncLock mLock
                Try
                    File.AppendAllText(mLogFile, String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1}{2}", Now, text, Environment.NewLine))
                Catch ex As IOException
                End Try
            End SyncLock
        End Sub

        Public Shared Sub AppendException(mode As DebugMode, ex As Exception)
            Append("EXCEPTION: " & ex.ToString(), DebugMode.Force, DebugIndent.None)
        End Sub

        Public Shared Sub EnterMethod(Optional text As String = "", <CallerMemberName> Optional caller As String = "")
            Append("> " & caller & " " & text, DebugMode.Normal, DebugIndent.None)
        End Sub

        Public Shared Sub ExitMethod(Optional text As String = "", <CallerMemberName> Optional caller As String = "")
            Append("< " & caller & " " & text, DebugMode.Normal, DebugIndent.None)
        End Sub

        Public Shared Sub EnterMethod2(mode As DebugMode, text As String, <CallerMemberName> Optional caller As String = "")
            Append("> " & caller & " " & text, mode, DebugIndent.None)
        End Sub

        Public Shared Sub ExitMethod2(mode As DebugMode, text As String, <CallerMemberName> Optional caller As String = "")
            Append("< " & caller & " " & text, mode, DebugIndent.None)
        End Sub

        ''' <summary>Logs the error and, unless silent, tells the user what failed.</summary>
        Public Shared Sub ReportError(context As String, ex As Exception, silent As Boolean)
            AppendException(DebugMode.Force, ex)
            If Not silent Then MsgBox("There was a problem " & context & ":" & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Exclamation)
        End Sub

        Public Shared Sub ReportError(owner As Object, context As String, ex As Exception, silent As Boolean, showDetails As Boolean)
            ReportError(context, ex, silent)
        End Sub

    End Class

End Module
