' Stand-in for the maker's vendor library (NorthernApex): the Logger module.
' Written from what MercuryAPITest calls. Entries at or above the level in force (default Info,
' see SetLogLevel) go to standard output with a time stamp and the level, and to every added
' LogProvider whose own level they also reach; entries below the level in force are filtered out.
' All calls are serialised by one lock, so background threads may log.

Imports System.Collections.Generic
Imports System.Globalization

Namespace NorthernApex

  Public Module Logger

    ''' <summary>Ascending severity.</summary>
    Public Enum LogLevel
      Trace = 0
      Debug = 1
      Info = 2
      Warning = 3
      [Error] = 4
      LEVEL_FATAL = 5
    End Enum

    ''' <summary>An extra log destination: writes entries that reach its level to System.Diagnostics.Trace.</summary>
    Public Class LogProvider
      Private ReadOnly mLevel As LogLevel

      Public Sub New(level As LogLevel)
        mLevel = level
      End Sub

      Friend ReadOnly Property Level As LogLevel
        Get
          Return mLevel
        End Get
      End Property

      Friend Sub Write(line As String)
        System.Diagnostics.Trace.WriteLine(line)
      End Sub

      Friend Sub Flush()
        System.Diagnostics.Trace.Flush()
      End Sub
    End Class

    Private ReadOnly sLock As New Object()
    Private ReadOnly sProviders As New List(Of LogProvider)
    Private sLevel As LogLevel = LogLevel.Info

    Public Sub SetLogLevel(level As LogLevel)
      SyncLock sLock
        sLevel = level
      End SyncLock
    End Sub

    Public Sub AddLogProvider(p As LogProvider)
      If p Is Nothing Then Throw New ArgumentNullException("p")
      SyncLock sLock
        sProviders.Add(p)
      End SyncLock
    End Sub

    ''' <summary>
    ''' With no args the format text is written as it is; otherwise String.Format(format, args).
    ''' A format that does not fit its args is written as-is with the args appended, never dropped.
    ''' </summary>
    Public Sub Log(level As LogLevel, format As String, ParamArray args() As Object)
      Dim text As String
      If args Is Nothing OrElse args.Length = 0 Then
        text = format
      Else
        Try
          text = String.Format(CultureInfo.CurrentCulture, format, args)
        Catch ex As FormatException
          Dim shown(args.Length - 1) As String
          For i As Integer = 0 To args.Length - 1
            shown(i) = If(args(i) Is Nothing, "(null)", args(i).ToString())
          Next
          text = format & " [format error; args: " & String.Join(", ", shown) & "]"
        End Try
      End If
      Write(level, text)
    End Sub

    Public Sub Log(level As LogLevel, ex As Exception)
      Write(level, If(ex Is Nothing, "(null exception)", ex.ToString()))
    End Sub

    Public Sub LogFlush()
      SyncLock sLock
        Console.Out.Flush()
        For Each p As LogProvider In sProviders
          Try
            p.Flush()
          Catch ex As Exception
            Console.Error.WriteLine("Logger: provider flush failed: " & ex.Message)
          End Try
        Next
      End SyncLock
    End Sub

    Private Sub Write(level As LogLevel, text As String)
      Dim line As String = String.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}",
                                         DateTime.Now, LevelName(level), text)
      SyncLock sLock
        If level < sLevel Then Return
        Console.Out.WriteLine(line)
        For Each p As LogProvider In sProviders
          If level >= p.Level Then
            Try
              p.Write(line)
            Catch ex As Exception
              ' Report the failure and the entry it lost rather than swallowing both.
              Console.Error.WriteLine("Logger: provider failed (" & ex.Message & "): " & line)
            End Try
          End If
        Next
      End SyncLock
    End Sub

    Private Function LevelName(level As LogLevel) As String
      If level = LogLevel.LEVEL_FATAL Then Return "Fatal"
      Return level.ToString()
    End Function

  End Module

End Namespace
