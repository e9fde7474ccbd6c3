' Walks through CSA game records stored in a KifuData folder beside the entry assembly, one file
' and one position at a time, and can also save a record as CSA text. The constructor fixes the
' file list. Callers check hasNextFile before readNextFile, which parses a file into kifu and
' resets the position index. hasNextKyokumen and NextKyokumen then advance that index, which
' CurrentKyokumen and Moving share to index the position and move lists.
Imports ShogiNextMove.Board.Kifu
Public Class KifuDataDirectoryReader
    Private kifu As New Kifu
    Private _dirname As String
    Private _file As String()
    Private _fileIndex As Integer
    Private _kifuIndex As Integer
    Public ReadOnly Property CurrentKyokumen As Board.Kyokumen
        Get
            Return kifu.KyokumenList(_kifuIndex)
        End Get
    End Property
    Public ReadOnly Property Moving As Board.Te
        Get
            Return kifu.MoveList(_kifuIndex)
        End Get
    End Property
    Public ReadOnly Property hasMove As Boolean
        Get
            Return _kifuIndex < kifu.MoveList.Count
        End Get
    End Property
    Public ReadOnly Property dirName() As String
        Get
            ' For example, an assembly in folder App gives App\KifuData\.
            Return _dirname & "\KifuData\"
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return _file.Count
        End Get
    End Property
    Public Sub New()

        Dim path As String = System.Reflection.Assembly.GetEntryAssembly().Location
        _dirname = System.IO.Path.GetDirectoryName(path)
        ' Only top-level *.csa files are listed, and only once, here.
        _file = System.IO.Directory.GetFiles(dirName, "*.csa", System.IO.SearchOption.TopDirectoryOnly)
        _fileIndex = 0

    End Sub
    Public Sub Write(ByVal kifu As Kifu, ByVal filename As String)
        Dim kifuWriter As New CSAKifuWriter
        Dim kifustr As String = kifuWriter.MakeKifuCSAString(kifu)
        ' Overwrites any existing file.
        Using file As New System.IO.StreamWriter(filename, False, System.Text.Encoding.GetEncoding("shift_jis"))
            file.Write(kifustr)
        End Using
    End Sub
    Public Sub readNextFile()
        ' Call only when hasNextFile is True.
        Debug.Assert(_fileIndex < _file.Length)
        Using file As New System.IO.StreamReader(_file(_fileIndex), System.Text.Encoding.GetEncoding("shift_jis"))
            Dim kifuStr As String = file.ReadToEnd()
            Dim kifuReader As New Board.Kifu.CSAKifuReader()
            kifu = kifuReader.ReadCSAString(kifuStr)
        End Using
        _fileIndex += 1
        _kifuIndex = 0
    End Sub
    Public Function hasNextFile() As Boolean
        If _fileIndex < _file.Length Then
            Return True
        End If
        Return False
    End Function

    Public Function hasNextKyokumen() As Boolean
        ' Stops at the last position so NextKyokumen stays in range: with 3 positions, index 2
        ' returns False.
        If _kifuIndex < kifu.KyokumenList.Count - 1 Then
            Return True
        End If
        Return False
    End Function


    Public Function NextKyokumen() As Board.Kyokumen
        _kifuIndex += 1
        Return CurrentKyokumen
    End Function
End Class
