' Wraps System.IO.File calls so that each runs inside a retry loop, which sleeps between failed
' tries and lengthens the wait after each failure other than FileNotFoundException. Most public
' members build a lambda around one File call and hand it to AttemptsFunction, AttemptsSub or
' AttemptsIfExistsSub, using either the shared defaults or the attempts and seconds the caller
' gives. When the tries run out, the last exception is rethrown unchanged. The string-returning
' OpenText overload does not retry: it serializes on a shared lock and logs failures instead of
' throwing. SafeFilename only edits a name and never touches the disk.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Text

Public Class FileUtils
    ''' <summary>
    ''' Only the string-returning OpenText overload writes to this log; the retry helpers rethrow
    ''' without logging.
    ''' </summary>
    Private Shared ReadOnly Log As NLog.Logger = NLog.LogManager.GetLogger("FileUtils")
    ''' <summary>
    ''' Only the string-returning OpenText overload takes this lock, so only calls to that overload
    ''' are serialized against each other.
    ''' </summary>
    Private Shared ReadOnly obj As New Object
    ''' <summary>
    ''' Every overload without retry arguments uses these defaults. A failure other than
    ''' FileNotFoundException that keeps happening gives five calls, with sleeps of 1, 2, 3 and 4
    ''' seconds, and the fifth failure is rethrown.
    ''' </summary>
    Private Shared ReadOnly _attempts As Integer = 5
    Private Shared ReadOnly _delaySeconds As Integer = 1
    Private Shared ReadOnly _incrementSeconds As Integer = 1

    ''' <summary>
    ''' The private constructor leaves only the shared members usable.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Only opening the file is retried; the caller owns the returned stream and must dispose it.
    ''' </summary>
    Public Shared Function OpenRead(path As String) As FileStream
        Return AttemptsFunction(Function() System.IO.File.OpenRead(path))
    End Function

    Public Shared Function ReadAllLines(path As String) As String()
        Return AttemptsFunction(Function() System.IO.File.ReadAllLines(path))
    End Function

    ''' <summary>
    ''' ToList enumerates after AttemptsFunction has returned, so errors raised while reading the
    ''' lines fall outside the retry loop.
    ''' </summary>
    Public Shared Function ReadLines(path As String) As List(Of String)
        Return AttemptsFunction(Function() System.IO.File.ReadLines(path)).ToList
    End Function
    Public Shared Function OpenText(path As String) As StreamReader
        Return AttemptsFunction(Function() System.IO.File.OpenText(path))
    End Function

    ''' <summary>
    ''' Reads the whole file once, with no retries. The incoming value of s is always replaced, and
    ''' any exception is logged and turned into an empty string.
    ''' </summary>
    Public Shared Function OpenText(path As String, s As String) As String
        SyncLock obj
            Try
                Using sr As System.IO.StreamReader = System.IO.File.OpenText(path)
                    s = sr.ReadToEnd()
                End Using
            Catch ex As Exception
                s = String.Empty
                Log.Error(ex, "OpenText")
            End Try
        End SyncLock
        Return s
    End Function

    ''' <summary>
    ''' CreateText creates or truncates the file. The retry covers only that step, and the caller
    ''' owns the returned writer.
    ''' </summary>
    Public Shared Function CreateText(path As String) As StreamWriter
        Return AttemptsFunction(Function() System.IO.File.CreateText(path))
    End Function

    Public Shared Function ReadAllText(path As String) As String
        Return AttemptsFunction(Function() System.IO.File.ReadAllText(path))
    End Function

    Public Shared Function ReadAllText(path As String, encoding As Encoding) As String
        Return AttemptsFunction(Function() System.IO.File.ReadAllText(path, encoding))
    End Function

    Public Shared Sub AppendAllText(path As String, contents As String)
        AttemptsSub(Sub() System.IO.File.AppendAllText(path, contents))
    End Sub

    Public  Shared Sub WriteAllText(path As String, contents As String, encoding As Encoding)
        AttemptsSub(Sub() System.IO.File.WriteAllText(path, contents, encoding))
    End Sub

    Public Shared Sub WriteAllText(path As String, contents As String)
        AttemptsSub(Sub() System.IO.File.WriteAllText(path, contents))
    End Sub

    Public Shared Sub WriteAllLines(path As String, contents As List(Of String), encoding As Encoding)
        AttemptsSub(Sub() System.IO.File.WriteAllLines(path, contents, encoding))
    End Sub

    Public Shared Sub WriteAllBytes(path As String, bytes As Byte())
        AttemptsSub(Sub() System.IO.File.WriteAllBytes(path, bytes))
    End Sub

    Public Shared Sub Delete(path As String)
        AttemptsSub(Sub() System.IO.File.Delete(path))
    End Sub

    ''' <summary>
    ''' Whole-second arguments become TimeSpans. An attempts value of zero or less still runs the
    ''' delete once, because the first failure drops the count to zero or below and rethrows.
    ''' </summary>
    Public Shared Sub Delete(path As String, attempts As Integer, delaySeconds As Integer, incrementSeconds As Integer)
        AttemptsSub(Sub() System.IO.File.Delete(path), attempts, TimeSpan.FromSeconds(delaySeconds), TimeSpan.FromSeconds(incrementSeconds))
    End Sub

    ''' <summary>
    ''' A FileNotFoundException ends the delete quietly; other failures retry with the defaults.
    ''' </summary>
    Public Shared Sub DeleteIfExists(path As String)
        AttemptsIfExistsSub(Sub() System.IO.File.Delete(path))
    End Sub
    Public Shared Sub DeleteIfExists(path As String, attempts As Integer, delaySeconds As Integer, incrementSeconds As Integer)
        AttemptsIfExistsSub(Sub() System.IO.File.Delete(path), attempts, TimeSpan.FromSeconds(delaySeconds), TimeSpan.FromSeconds(incrementSeconds))
    End Sub

    ''' <summary>
    ''' With overwrite, the move is a copy followed by a delete, each retried on its own, so if the
    ''' delete runs out of tries the file remains at both paths. Without overwrite, File.Move is
    ''' used, which fails when the destination exists.
    ''' </summary>
    Public Shared Sub Move(sourceFileName As String, destFileName As String, overwrite As Boolean)
        If overwrite Then
            AttemptsSub(Sub() System.IO.File.Copy(sourceFileName, destFileName, overwrite))
            AttemptsSub(Sub() System.IO.File.Delete(sourceFileName))
        Else
            AttemptsSub(Sub() System.IO.File.Move(sourceFileName, destFileName))
        End If
    End Sub
    ''' <summary>
    ''' This overload never overwrites, whatever the destination holds.
    ''' </summary>
    Public Shared Sub Move(sourceFileName As String, destFileName As String, attempts As Integer, delaySeconds As Integer, incrementSeconds As Integer)
        AttemptsSub(Sub() System.IO.File.Move(sourceFileName, destFileName), attempts, TimeSpan.FromSeconds(delaySeconds), TimeSpan.FromSeconds(incrementSeconds))
    End Sub

    ''<summary>
    '' OS, Antivirus scanners, and other processes can lock files.
    Private Shared Function AttemptsFunction(Of T)(proc As Func(Of T)) As T
        Return AttemptsFunction(proc, _attempts, TimeSpan.FromSeconds(_delaySeconds), TimeSpan.FromSeconds(_incrementSeconds))
    End Function
    Private Shared Function AttemptsFunction(Of T)(proc As Func(Of T), attempts As Integer, delay As TimeSpan, delayIncrement As System.TimeSpan) As T
        Do
            Try
                Return proc.Invoke
            Catch ex As System.IO.FileNotFoundException
                attempts = attempts - 1
                If attempts <= 0 Then Throw
                attempts = 0
                delay = TimeSpan.FromSeconds(2)
                System.Threading.Thread.Sleep(delay)
            Catch ex As Exception
                attempts = attempts - 1
                If attempts <= 0 Then Throw
                System.Threading.Thread.Sleep(delay)
                delay += delayIncrement
            End Try
        Loop
    End Function

    Private Shared Sub AttemptsSub(proc As System.Action)
        AttemptsSub(proc, _attempts, TimeSpan.FromSeconds(_delaySeconds), TimeSpan.FromSeconds(_incrementSeconds))
    End Sub
    ''' <summary>
    ''' Counts tries the same way as AttemptsFunction, except that success leaves the loop through
    ''' Exit Do instead of Return.
    ''' </summary>
    Private Shared Sub AttemptsSub(proc As System.Action, attempts As Integer, delay As TimeSpan, delayIncrement As System.TimeSpan)
        Do
            Try
                proc.Invoke()
                Exit Do
            Catch ex As System.IO.FileNotFoundException
                attempts = attempts - 1
                If attempts <= 0 Then Throw
                attempts = 0
                delay = TimeSpan.FromSeconds(2)
                System.Threading.Thread.Sleep(delay)
            Catch ex As Exception
                attempts = attempts - 1
                If attempts <= 0 Then Throw
                System.Threading.Thread.Sleep(delay)
                delay += delayIncrement
            End Try
        Loop
    End Sub

    Private Shared Sub AttemptsIfExistsSub(proc As System.Action)
        AttemptsIfExistsSub(proc, _attempts, TimeSpan.FromSeconds(_delaySeconds), TimeSpan.FromSeconds(_incrementSeconds))
    End Sub
    Private Shared Sub AttemptsIfExistsSub(proc As System.Action, attempts As Integer, delay As TimeSpan, delayIncrement As System.TimeSpan)
        Do
            Try
                proc.Invoke()
                Exit Do
            Catch ex As System.IO.FileNotFoundException
                Exit Do
            Catch ex As Exception
                attempts = attempts - 1
                If attempts <= 0 Then Throw
                System.Threading.Thread.Sleep(delay)
                delay += delayIncrement
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Replaces each character the current platform rejects in file names with replaceChar, which
    ''' may be any string. '/' is rejected on every platform, so "a/b" becomes "a_b". Path
    ''' separators are replaced too, so pass a bare name rather than a path.
    ''' </summary>
    Public Shared Function SafeFilename(filename As String, Optional replaceChar As String = "_") As String
        Dim invalidChars As Char() = System.IO.Path.GetInvalidFileNameChars()
        For Each c As Char In invalidChars
            filename = filename.Replace(c.ToString(), replaceChar)
        Next
        Return filename
    End Function

End Class
