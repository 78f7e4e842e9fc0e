Imports System.IO
Imports System.Threading
Imports Xunit

' The reader stand-in is chosen through an environment variable and the forms share one UI
' thread's message loop, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the reader stand-in at a fresh copy of a reader file and waits on the forms.
''' </summary>
Public Module TestSupport

    Public ReadOnly RepoRoot As String = FindRepoRoot()

    Private Function FindRepoRoot() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(dir, "stubs", "reader-standin.txt"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return dir
    End Function

    ''' <summary>
    ''' Attaches the example reader with its tags, or with the given tag lines in their place.
    ''' Each call makes a new file, so the reader starts from the file's state.
    ''' </summary>
    Public Function UseReader(ParamArray tagLines As String()) As String
        Dim lines As List(Of String) = File.ReadAllLines(Path.Combine(RepoRoot, "stubs", "reader-standin.txt")).ToList()
        If tagLines.Length > 0 OrElse lines.Count = 0 Then
            lines.RemoveAll(Function(l) l.StartsWith("tag "))
            lines.AddRange(tagLines)
        End If
        Dim file_ As String = Path.Combine(Path.GetTempPath(), "reader-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllLines(file_, lines)
        Environment.SetEnvironmentVariable("READER_STANDIN", file_)
        Return file_
    End Function

    Public Function TagLine(ByVal epc As String, ByVal tid As String, ByVal rssi As Integer) As String
        Return String.Format("tag epc={0} tid={1} rssi={2} antenna=1 killpassword=DEADC0DE", epc, tid, rssi)
    End Function

    Public Sub NoReader()
        Environment.SetEnvironmentVariable("READER_STANDIN", Nothing)
    End Sub

    ''' <summary>
    ''' Runs the message loop until the condition holds; fails the test after the time-out.
    ''' </summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal what As String, Optional ByVal timeoutMs As Integer = 8000)
        Dim deadline As DateTime = DateTime.Now.AddMilliseconds(timeoutMs)
        While Not condition()
            If DateTime.Now > deadline Then Assert.Fail("Timed out waiting for " & what)
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Public Function Shown(Of T As {Form, New})() As T
        Dim form_ As New T()
        form_.Show()
        Application.DoEvents()
        Return form_
    End Function

End Module
