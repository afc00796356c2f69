' Keeps a file's text in memory and re-reads it only when its last write time differs from the one
' recorded at the previous read. ReadAllText calls Refresh first. A successful re-read stores the
' text in _data, replaces _fileInfo, then calls OnRead, which FileCachedItem turns into a call to
' the derived Deserialize that sets Item.
Imports System.IO
Imports System.Text

Public MustInherit Class FileCachedItem(Of T)
    Inherits FileCache

    Private _item As T

    Public Sub New(ByVal fileName As String)
        MyBase.New(fileName)
    End Sub

    Protected MustOverride Sub Deserialize()

    Public Property Item As T
        Get
            Return _item
        End Get
        Protected Set(value As T)
            _item = value
        End Set
    End Property

    ''' <summary>
    ''' First reached from the FileCache constructor, so the first Deserialize runs before the
    ''' derived class's own constructor body.
    ''' </summary>
    Protected Overrides Sub OnRead()
        Deserialize()
    End Sub
End Class

Public Class FileCache
    Private Shared Log As NLog.ILogger = NLog.LogManager.GetLogger("FileCache")
    Private ReadOnly _fileName As String
    Private ReadOnly _lock As New Object()
    Protected _fileInfo As FileInfo
    Protected _data As String = ""
    Private _readTime As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Reads at construction only if the file exists, and hands the content to OnRead, so
    ''' Deserialize runs for it. A file missing at first leaves _data empty and is read once it
    ''' appears.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        _fileName = fileName
        _fileInfo = New FileInfo(_fileName)
        If _fileInfo.Exists = True Then
            ReadFile()
            OnRead()
        End If

        Refresh()
    End Sub

    Public Function Exist() As Boolean
        Return File.Exists(_fileName)
    End Function

    ''' <summary>
    ''' Refresh file cache if file last write time changed
    ''' </summary>
    Public Sub Refresh()
        ' A fresh FileInfo is taken on each call, because a FileInfo keeps the attributes it first
        ' loaded.
        Dim currentFile = New FileInfo(_fileName)
        If (currentFile.Exists = True) Then
            SyncLock _lock
                Try
                    If currentFile.LastWriteTime <> _fileInfo.LastWriteTime Then
                        ReadFile()
                        ' Set only after ReadFile succeeds, so a failed read keeps the old time
                        ' and text and the next Refresh tries again; an exception from OnRead
                        ' comes after this swap and is not retried.
                        _fileInfo = currentFile
                        OnRead()
                    End If
                Catch ex As Exception
                    Log.Error(ex, "Error on read file")
                End Try
            End SyncLock
        End If
    End Sub

    Private Sub ReadFile()
        Log.Debug(String.Format("Reading file {0}", _fileName))
        If IsUnicode(_fileName) Then
            _data = File.ReadAllText(_fileName, Encoding.Unicode)
        Else
            _data = File.ReadAllText(_fileName, Encoding.Default)
        End If
    End Sub

    Public Shared Function IsUnicode(ByVal filePath As String) As Boolean
        Try
            Dim bom As Byte()
            Using reader As New StreamReader(filePath, True)
                ' The reader examines the BOM only on the first Read. Only UTF-16, in either byte
                ' order, has a 2-byte preamble; a file with no BOM, or an empty one, keeps the
                ' reader's UTF-8 default and gives False.
                reader.Read()
                bom = reader.CurrentEncoding.GetPreamble()
            End Using

            If bom IsNot Nothing AndAlso bom.Length = 2 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public ReadOnly Property LastWriteTime As DateTime
        Get
            Return _fileInfo.LastWriteTime
        End Get
    End Property


    Protected Overridable Sub OnRead()

    End Sub

    Public Function ReadAllText() As String
        Refresh()
        Return _data
    End Function
End Class
