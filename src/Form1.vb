' Shows a GB2312 text file a short piece at a time in a rich text box, driven by a timer, and
' remembers where reading stopped. On load, cynevel.ini in the working directory supplies the file
' path, a mark string and a finished flag, and the first row containing the mark becomes the start
' row. Each tick shows the next row, or the next queued 14-character piece of a long row. Keys
' move _readRow, change the timer interval or pause the display. Text shown while the timer runs
' becomes the new mark, and closing the form writes it back to the ini file unless an error was
' recorded.
Imports System.Text
Imports System.IO

Public Class Form1
    '变量
    Dim _iniFilePath As String = ""         '配置文件路径
    Dim _xsFilePath As String = ""          'xs文件的全路径
    Dim _lastMark As String = ""            '标签页
    ''' <summary>
    ''' Holds the text "true" or "false", read from and written to the ini file; "true" means the
    ''' end was reached.
    ''' </summary>
    Dim _isdone As String = ""              '是否看完
    ''' <summary>
    ''' False once the end has been shown or the ini says the file was finished; navigation keys set
    ''' it back to True and reset _isdone.
    ''' </summary>
    Dim _isContinue As Boolean = True       '是否读完时，又输入字符
    ''' <summary>
    ''' Last text shown while the timer was running; saveFile prefers it over _lastMark.
    ''' </summary>
    Dim _newMark As String = ""
    Dim _xsString() As String = Nothing
    ''' <summary>
    ''' 1-based index into _xsString of the row to show next, or of the row whose queued pieces are
    ''' still being shown; a value past the last row makes the next tick report the end.
    ''' </summary>
    Dim _readRow As Integer = 0
    ''' <summary>
    ''' Pieces of the current long row still to be shown, taken from the front one per tick.
    ''' </summary>
    Dim _leftStringAL As New ArrayList
    ''' <summary>
    ''' Non-empty means an error text is on screen: TextChanged then does not record it as the mark,
    ''' and closing skips saveFile.
    ''' </summary>
    Dim _errorMessage As String = ""
    ''' <summary>
    ''' User-chosen interval, kept so it can be restored after blank rows drop the timer to 1 ms.
    ''' </summary>
    Dim _currentInteval As Integer = 1
    '拼音类
    Dim _myGB2312 As GB2PY = Nothing
    '上下页||首尾页   标识
    Private Enum page
        init
        pageUp
        pageDown
        Home
        [End]
    End Enum
    ''' <summary>
    ''' Any value but init makes the next tick throw away queued pieces and start afresh at
    ''' _readRow; that tick sets it back to init.
    ''' </summary>
    Dim _pageFlg As page = page.init
    ''' <summary>
    ''' Most characters shown per tick; longer rows are split into pieces of this size.
    ''' </summary>
    Const _textShowDefaultCount As Integer = 14

#Region "键盘功能"
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Escape                    '退写程序
                    Me.Close()
                Case Keys.Up                        '小时改变
                    ' The interval must stay positive, so Up stops at the smallest value 100-steps
                    ' allow, e.g. 150 becomes 50 and then stays.
                    If tmr.Interval - 100 > 0 Then
                        tmr.Interval = tmr.Interval - 100
                        _currentInteval = tmr.Interval
                    End If
                    e.Handled = True
                Case Keys.Down                      '大时改变
                    tmr.Interval = tmr.Interval + 100
                    _currentInteval = tmr.Interval
                    e.Handled = True
                Case Keys.Left
                    e.Handled = True
                Case Keys.Right
                    e.Handled = True
                Case Keys.ControlKey
                    ' The timer is stopped before clearing so TextChanged does not record the
                    ' empty text as the mark.
                    tmr.Enabled = False
                    rtxt文本.Text = ""
                Case Keys.F12
                    If e.Shift Then
                        ' The text is cleared before the timer restarts for the same reason; after
                        ' a finished read, reading starts again at row 1.
                        rtxt文本.Text = ""
                        tmr.Enabled = True
                        If _isContinue = False Then
                            _readRow = 1
                            _isdone = "false"
                            _isContinue = True
                        End If
                    End If

                ' Only while paused, the shown text is replaced by what getAllPY returns for it;
                ' the GB2PY object is created on first use and kept.
                Case Keys.Enter
                    '拼音显示关闭状态时
                    If tmr.Enabled = False Then
                        If _myGB2312 Is Nothing Then
                            _myGB2312 = New GB2PY
                        End If
                        rtxt文本.Text = _myGB2312.getAllPY(rtxt文本.Text.Trim)
                    End If
                    e.Handled = True
                Case Keys.PageUp
                    ' After a row is fully shown _readRow already points past it, so minus 2 lands
                    ' on the row before the one shown; while chunks of the row are still queued it
                    ' points at that row, so minus 1. Blank rows are then stepped over backwards,
                    ' stopping at row 1.
                    Dim iBack As Integer = 2
                    If _leftStringAL.Count <> 0 Then
                        iBack = 1
                    End If
                    If _readRow - iBack >= 1 Then
                        tmr.Enabled = False
                        _readRow = _readRow - iBack
                        '退到头了
                        While _xsString(_readRow - 1).Trim = ""
                            If _readRow - 1 >= 1 Then
                                _readRow = _readRow - 1
                            Else
                                _readRow = 1
                                Exit While
                            End If
                        End While
                        _pageFlg = page.pageUp
                        tmr.Enabled = True
                    Else
                        tmr.Enabled = False
                        _readRow = 1
                        _pageFlg = page.pageUp
                        tmr.Enabled = True
                    End If

                    ' Any navigation after the end resumes reading: the finished flag is reset so
                    ' saveFile records a mark again.
                    If _isContinue = False Then
                        _isdone = "false"
                        _isContinue = True
                    End If
                Case Keys.PageDown
                    ' Adds one to _readRow, capped at the last row; after a fully shown row
                    ' _readRow already points to the next one, so the row shown is the one after
                    ' that.
                    If _readRow + 1 <= _xsString.Length Then
                        tmr.Enabled = False
                        _readRow += 1
                        _pageFlg = page.pageDown
                        tmr.Enabled = True
                    Else
                        tmr.Enabled = False
                        _readRow = _xsString.Length
                        _pageFlg = page.pageDown
                        tmr.Enabled = True
                    End If
                    If _isContinue = False Then
                        _isdone = "false"
                        _isContinue = True
                    End If
                Case Keys.Home
                    tmr.Enabled = False
                    _readRow = 1
                    _pageFlg = page.Home
                    tmr.Enabled = True
                    If _isContinue = False Then
                        _isdone = "false"
                        _isContinue = True
                    End If
                Case Keys.End
                    tmr.Enabled = False
                    ' Jumps to the last row itself, not past it, so that row is shown before the
                    ' end message.
                    _readRow = _xsString.Length
                    _pageFlg = page.End
                    tmr.Enabled = True
                    If _isContinue = False Then
                        _isdone = "false"
                        _isContinue = True
                    End If
            End Select
        Catch ex As Exception
            ' Errors here, such as _xsString never having been loaded, stop the timer before the
            ' message is shown so it is not taken as the mark.
            tmr.Enabled = False
            _errorMessage = ex.Message
            rtxt文本.Text = _errorMessage
        End Try
    End Sub

#End Region

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim aInfor() As String = Nothing
            Dim iRow As Integer
            Dim iFindMarkStartIndex As Integer
            Dim iNewRow As Integer

            '先置计时器置为不可用
            tmr.Enabled = False
            ' The timer stays off through loading so messages shown here do not become the mark; a
            ' missing file leaves _errorMessage set, so closing will not rewrite the ini.
            _iniFilePath = System.IO.Path.GetFullPath("cynevel.ini")
            If System.IO.File.Exists(_iniFilePath) = False Then
                _errorMessage = "ini文件不存在"
                rtxt文本.Text = _errorMessage
                Exit Sub
            End If
            '读取配置文件，生成查询用数组
            aInfor = File.ReadAllLines(_iniFilePath, System.Text.Encoding.GetEncoding("gb2312"))
            For iRow = 0 To aInfor.Length - 1
                ' Lines are matched by their tag prefix; if a tag repeats the last one wins, and
                ' other lines are ignored.
                If Microsoft.VisualBasic.Left(aInfor(iRow), 8) = "<xsPath>" Then
                    _xsFilePath = GetIniString(aInfor(iRow), 8)
                ElseIf Microsoft.VisualBasic.Left(aInfor(iRow), 10) = "<lastMark>" Then
                    _lastMark = GetIniString(aInfor(iRow), 10)
                ElseIf Microsoft.VisualBasic.Left(aInfor(iRow), 8) = "<isdone>" Then
                    _isdone = GetIniString(aInfor(iRow), 8)
                End If
            Next

            If System.IO.File.Exists(_xsFilePath) = False Then
                _errorMessage = "xs不存在"
                rtxt文本.Text = _errorMessage
                Exit Sub
            End If
            _xsString = File.ReadAllLines(_xsFilePath, System.Text.Encoding.GetEncoding("gb2312"))
            If _xsString.Length = 0 Then
                _errorMessage = "xs里没有东东"
                rtxt文本.Text = _errorMessage
                Exit Sub
            End If

            If _lastMark.Trim <> "" Then
                iFindMarkStartIndex = 0
                For iNewRow = 0 To _xsString.Length - 1
                    ' Binary InStr is a case-sensitive search; the first row containing the mark
                    ' anywhere becomes the start row, e.g. a match in _xsString(4) gives _readRow
                    ' 5.
                    iFindMarkStartIndex = InStr(_xsString(iNewRow), _lastMark, CompareMethod.Binary)
                    If iFindMarkStartIndex <> 0 Then
                        _readRow = iNewRow + 1
                        Exit For
                    End If
                Next
                ' With no match the notice is shown but _errorMessage is cleared again, so the
                ' position is still saved on closing.
                If _readRow = 0 Then
                    _errorMessage = "未找到标签页,从头看起"
                    rtxt文本.Text = _errorMessage
                    _readRow += 1
                    _errorMessage = ""
                End If
            Else
                _readRow = 1
            End If

            ' A finished read starts paused at the last row; a navigation key or Shift+F12 resets
            ' the flags and restarts the timer.
            If _isdone = "true" Then
                rtxt文本.Text = "上次已看完，按其他有效键继续"

                _isContinue = False
                _readRow = _xsString.Length
                tmr.Enabled = False
                tmr.Interval = 2500
                _currentInteval = tmr.Interval

            Else
                '启动定时器
                tmr.Enabled = True
                tmr.Interval = 2500
                _currentInteval = tmr.Interval
            End If
        Catch ex As Exception
            _errorMessage = ex.Message
            rtxt文本.Text = _errorMessage
        End Try
    End Sub

    Private Sub Form1_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        tmr.Enabled = False
        rtxt文本.Text = ""
    End Sub

#Region "定时器Tick事件，用于操作显示文字"

    Private Sub tmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr.Tick
        Try
            Dim iCharacterCount As Integer = 0
            Dim sStrInRichTextbox As String = ""
            '文件读完时
            If _readRow > _xsString.Length Then

                tmr.Enabled = False
                rtxt文本.Text = "xs看完了，恭喜^_^"

                _isdone = "true"
                _isContinue = False

                Exit Sub
            End If

            Dim iOnePageShowCount As Integer = 0
            Dim sTemStr As String = ""
            Dim iPageCount As Integer = 0
            Dim sRemainStr As String = ""

            '上下次重新从头读取，即清空上一页没有读完的部分
            If _pageFlg = page.init Then
                ' In normal flow the queued pieces of the current row come first, one per tick,
                ' and _readRow advances only when the last piece leaves the queue.
                If _leftStringAL.Count <> 0 Then
                    '余下本行
                    rtxt文本.Text = _leftStringAL(0)
                    _leftStringAL.RemoveAt(0)
                    If _leftStringAL.Count = 0 Then
                        '读下一行
                        _readRow += 1
                    End If
                    Exit Sub
                End If
            Else
                '清空数组
                _leftStringAL.Clear()
            End If

            ' The untrimmed length decides whether the row is split, while the trimmed text is
            ' what gets shown.
            iOnePageShowCount = _xsString(_readRow - 1).Length
            sStrInRichTextbox = _xsString(_readRow - 1).Trim

            '空行处理
            If sStrInRichTextbox = "" Then
                ' Blank rows are skipped on a 1 ms tick; the next non-blank row restores
                ' _currentInteval.
                tmr.Interval = 1
                _readRow += 1
                Exit Sub
            Else
                If tmr.Interval = 1 Then
                    tmr.Interval = _currentInteval
                End If
            End If

            If iOnePageShowCount > _textShowDefaultCount Then
                rtxt文本.Text = Microsoft.VisualBasic.Left(sStrInRichTextbox, _textShowDefaultCount).Trim
                ' Example: a 30-character row shows characters 1-14 now and queues 15-28 and
                ' 29-30; with 28 characters the second Mid starts past the end, returns empty and
                ' is not queued.
                iPageCount = Fix(iOnePageShowCount / _textShowDefaultCount)
                sRemainStr = ""
                '加入数组
                For jj As Integer = 0 To iPageCount - 1
                    sRemainStr = Mid(sStrInRichTextbox, _textShowDefaultCount * (jj + 1) + 1, _textShowDefaultCount)
                    If sRemainStr.Trim <> "" Then
                        _leftStringAL.Add(sRemainStr)
                    End If
                Next

            Else
                rtxt文本.Text = sStrInRichTextbox.Trim
            End If

            ' A row that fit in one tick, or whose extra pieces were all blank, moves on now;
            ' otherwise the queue drains first.
            If _leftStringAL.Count = 0 Then
                _readRow += 1
            End If

            If _pageFlg <> page.init Then
                _pageFlg = page.init
            End If

        Catch ex As Exception
            _errorMessage = ex.Message
            rtxt文本.Text = _errorMessage
        End Try
    End Sub
#End Region

    Private Sub rtxt文本_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtxt文本.MouseClick

    End Sub

    Private Sub rtxt文本_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtxt文本.TextChanged
        '纪录当前读书位置
        If tmr.Enabled = True Then
            If _errorMessage = "" Then
                _newMark = rtxt文本.Text
            End If
        End If
    End Sub
    '最后
    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' An error during loading or reading leaves the ini untouched.
        If _errorMessage = "" Then
            saveFile()
        End If
    End Sub

#Region "右键功能"
    '显示
    Private Sub showToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles showToolStripMenuItem1.Click
        ' Only when the text box lacks focus: pauses, clears and brings the window back to normal
        ' size.
        If Me.rtxt文本.Focused = False Then
            tmr.Enabled = False
            rtxt文本.Text = ""
            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
            Me.Activate()
        End If
    End Sub
    '退出
    Private Sub exitToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitToolStripMenuItem1.Click
        Me.Close()
    End Sub
    Private Sub exitToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitToolStripMenuItem2.Click
        Me.Close()
    End Sub
    Private Sub clearToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearToolStripMenuItem2.Click
        tmr.Enabled = False
        rtxt文本.Text = ""
    End Sub
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        ' Same as the show menu item, without the focus check.
        tmr.Enabled = False
        rtxt文本.Text = ""
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Activate()
    End Sub

#End Region

    Private Sub saveFile()
        '保存进度
        If System.IO.File.Exists(_iniFilePath) = True Then
            Try
                ' Overwrites the ini with three lines of the form <tag><value>, which GetIniString
                ' reads back; if the file is gone nothing is written.
                Dim sw As StreamWriter = New StreamWriter(_iniFilePath, False, System.Text.Encoding.GetEncoding("gb2312"))
                '上一次的标签页
                Dim sMarkPage As String = ""
                '小说文件
                If _xsFilePath <> "" Then
                    sMarkPage = "<xsPath>" & "<" & _xsFilePath & ">"
                    sw.WriteLine(sMarkPage)
                End If
                ' When finished the mark is written empty, since Load places a finished read at
                ' the last row anyway.
                If _isdone = "true" Then
                    sMarkPage = "<lastMark>" & "<" & ">"
                    sw.WriteLine(sMarkPage)
                    sMarkPage = "<isdone>" & "<" & _isdone & ">"
                    sw.WriteLine(sMarkPage)
                Else
                    ' _newMark is empty if nothing was shown while the timer ran, so the mark read
                    ' at load is kept.
                    If _newMark <> "" Then
                        sMarkPage = "<lastMark>" & "<" & _newMark & ">"
                        sw.WriteLine(sMarkPage)
                    Else
                        sMarkPage = "<lastMark>" & "<" & _lastMark & ">"
                        sw.WriteLine(sMarkPage)
                    End If
                    sMarkPage = "<isdone>" & "<" & "false" & ">"
                    sw.WriteLine(sMarkPage)
                End If

                sw.Close()
            Catch exp As Exception
                MsgBox(exp.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Drops the first lenth chars, then the &lt; and &gt; around the value, then trims, so a mark
    ''' may hold &lt; or &gt;. Example: "&lt;lastMark&gt;&lt;abc&gt;" with lenth 10 gives "abc". A
    ''' line no longer than the prefix gives "".
    ''' </summary>
    Private Function GetIniString(ByVal inString As String, ByVal lenth As Integer) As String
        Dim sInString As String = ""
        If inString.Length - lenth > 0 Then
            sInString = Microsoft.VisualBasic.Right(inString, inString.Length - lenth).Trim
            If sInString.StartsWith("<") Then
                sInString = sInString.Substring(1)
            End If
            If sInString.EndsWith(">") Then
                sInString = sInString.Substring(0, sInString.Length - 1)
            End If
            sInString = sInString.Trim
        End If
        Return sInString
    End Function

End Class
