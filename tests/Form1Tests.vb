Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports Xunit

' Form1 reads cynevel.ini from the working directory, which the whole process shares.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 as the program joins it: a working folder with cynevel.ini and a gb2312 novel,
''' the form shown so that Load runs, ticks through tmr, keys through KeyDown, menus through Click.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Files are written and read back in the same encoding, so the Chinese marks in the ini
    ''' compare equal to the literals in the assertions.
    ''' </summary>
    Private Shared ReadOnly Gb2312 As Encoding = Encoding.GetEncoding("gb2312")
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own empty folder under the
    ''' temp path.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private _form As Form1

    Public Sub New()
        Directory.CreateDirectory(_dir)
        ' Making the folder current lets the relative names cynevel.ini and xs.txt used by the
        ' helpers resolve inside it.
        Directory.SetCurrentDirectory(_dir)
    End Sub

    ''' <summary>
    ''' Order matters: the form goes first, then the process leaves the folder, because Windows will
    ''' not delete a folder that is a process's current directory.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _form?.Dispose()
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Lines go in the order xsPath, lastMark, isdone, each as &lt;key&gt;&lt;value&gt;. Tests read
    ''' the mark back as line index 1 and compare whole files, so Form1's save is expected to keep
    ''' this layout.
    ''' </summary>
    Private Sub WriteIni(xsPath As String, lastMark As String, isdone As String)
        File.WriteAllLines("cynevel.ini", {"<xsPath><" & xsPath & ">", "<lastMark><" & lastMark & ">", "<isdone><" & isdone & ">"}, Gb2312)
    End Sub

    Private Function Ini() As String()
        Return File.ReadAllLines("cynevel.ini", Gb2312)
    End Function

    ''' <summary>
    ''' The ini holds the absolute path of the novel. The defaults are an empty mark and a book not
    ''' yet finished.
    ''' </summary>
    Private Sub Start(rows As String(), Optional lastMark As String = "", Optional isdone As String = "false")
        File.WriteAllLines("xs.txt", rows, Gb2312)
        WriteIni(Path.Combine(_dir, "xs.txt"), lastMark, isdone)
        Show()
    End Sub

    ''' <summary>
    ''' Disposing any earlier form first lets a test reopen the book and see what the previous Close
    ''' saved.
    ''' </summary>
    Private Sub Show()
        _form?.Dispose()
        _form = New Form1
        _form.Show()
    End Sub

    Private Function Shown() As String
        Return _form.rtxt文本.Text
    End Function

    ''' <summary>
    ''' Calling OnTick raises Tick at once, whether or not the timer is enabled and without waiting
    ''' for its interval, so tests check Enabled separately.
    ''' </summary>
    Private Sub Tick()
        GetType(Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_form.tmr, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' OnKeyDown raises the form's KeyDown directly, so the key is handled whichever control has
    ''' focus.
    ''' </summary>
    Private Sub Press(keyData As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_form, {New KeyEventArgs(keyData)})
    End Sub

    ' 30 characters: shown as 14, 14 and 2.
    Private Const LongRow As String = "甲乙丙丁戊己庚辛壬癸子丑寅卯辰巳午未申酉戌亥天地玄黄宇宙洪荒"

    ''' <summary>
    ''' The mark is part of row 2, not the whole row. The timer starts at 2500 ms, and the first
    ''' tick shows that row.
    ''' </summary>
    <Fact>
    Public Sub Start_resumes_at_the_first_row_holding_the_mark()
        Start({"第一行", "第二行", "第三行"}, lastMark:="二行")
        Assert.True(_form.tmr.Enabled)
        Assert.Equal(2500, _form.tmr.Interval)
        Tick()
        Assert.Equal("第二行", Shown())
    End Sub

    <Fact>
    Public Sub Reading_shows_14_characters_a_tick_skips_blank_rows_and_ends_done()
        Start({LongRow, "   ", "末行"})
        Dim seen As New List(Of String)
        For i As Integer = 1 To 5
            Tick()
            seen.Add(Shown())
        Next
        ' The fourth tick lands on the blank row and leaves "洪荒" showing; the fifth reaches "末行".
        Assert.Equal({"甲乙丙丁戊己庚辛壬癸子丑寅卯", "辰巳午未申酉戌亥天地玄黄宇宙", "洪荒", "洪荒", "末行"}, seen)
        Assert.Equal(2500, _form.tmr.Interval)
        Tick()
        ' One tick past the last row shows the end message and stops the timer. Closing then saves
        ' an empty mark with isdone true.
        Assert.Equal("xs看完了，恭喜^_^", Shown())
        Assert.False(_form.tmr.Enabled)
        _form.Close()
        Assert.Equal({"<xsPath><" & Path.Combine(_dir, "xs.txt") & ">", "<lastMark><>", "<isdone><true>"}, Ini())
    End Sub

    <Fact>
    Public Sub Up_and_Down_change_the_interval_by_100_and_it_stays_above_0()
        Start({"第一行"})
        Press(Keys.Up)
        ' Up shortens the interval (2500 to 2400) and Down lengthens it. At 100, Up is refused
        ' rather than reaching 0.
        Assert.Equal(2400, _form.tmr.Interval)
        Press(Keys.Down)
        Press(Keys.Down)
        Assert.Equal(2600, _form.tmr.Interval)
        _form.tmr.Interval = 100
        Press(Keys.Up)
        Assert.Equal(100, _form.tmr.Interval)
    End Sub

    <Fact>
    Public Sub Paging_keys_move_between_rows()
        Start({"第一行", "", "第三行", LongRow, "第五行"})
        Tick()
        Press(Keys.PageDown)
        ' Row 2 is empty, so PageDown from row 1 lands on row 3.
        Tick()
        Assert.Equal("第三行", Shown())
        Press(Keys.PageUp)
        Tick()
        Assert.Equal("第一行", Shown())
        Press(Keys.End)
        Tick()
        Assert.Equal("第五行", Shown())
        Press(Keys.Home)
        Tick()
        Assert.Equal("第一行", Shown())
        ' Part of the long row is still queued, so PageUp goes back one row from it.
        Press(Keys.PageDown)
        ' The first tick shows row 3, and the second shows the first 14 characters of the long
        ' row.
        Tick()
        Tick()
        Assert.Equal("甲乙丙丁戊己庚辛壬癸子丑寅卯", Shown())
        Press(Keys.PageUp)
        Tick()
        Assert.Equal("第三行", Shown())
    End Sub

    <Fact>
    Public Sub Ctrl_or_losing_focus_hides_and_Shift_F12_resumes_from_row_1_after_the_end()
        Start({"第一行", "第二行"})
        Tick()
        ' Ctrl both stops the timer and empties the text box.
        Press(Keys.ControlKey Or Keys.Control)
        Assert.False(_form.tmr.Enabled)
        Assert.Equal("", Shown())
        ' Shift+F12 resumes after the last row shown, not from the start.
        Press(Keys.F12 Or Keys.Shift)
        Assert.True(_form.tmr.Enabled)
        Tick()
        Assert.Equal("第二行", Shown())
        ' Deactivate is raised directly, as when the window loses focus.
        GetType(Form).GetMethod("OnDeactivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_form, {EventArgs.Empty})
        Assert.False(_form.tmr.Enabled)
        Assert.Equal("", Shown())
        Press(Keys.F12 Or Keys.Shift)
        Tick()
        Assert.Equal("xs看完了，恭喜^_^", Shown())
        ' Once the end message is shown, Shift+F12 starts again at row 1.
        Press(Keys.F12 Or Keys.Shift)
        Tick()
        Assert.Equal("第一行", Shown())
    End Sub

    <Fact>
    Public Sub Enter_while_stopped_turns_the_typed_text_into_pinyin()
        Start({"第一行"})
        Press(Keys.ControlKey Or Keys.Control)
        ' The typed text has spaces at both ends and the result has none, while getAllPY keeps
        ' spaces, so the form trims the text.
        _form.rtxt文本.Text = " 中国abc "
        Press(Keys.Enter)
        Assert.Equal("zhongguoabc", Shown())
    End Sub

    <Fact>
    Public Sub Closing_saves_the_last_text_shown_as_the_mark()
        Start({LongRow, "第二行"})
        Tick()
        Press(Keys.ControlKey Or Keys.Control)
        ' Escape closes the form. The saved mark is the 14-character chunk shown, not the whole
        ' row.
        Press(Keys.Escape)
        Assert.Equal({"<xsPath><" & Path.Combine(_dir, "xs.txt") & ">", "<lastMark><甲乙丙丁戊己庚辛壬癸子丑寅卯>", "<isdone><false>"}, Ini())
        Show()
        ' The mark is found inside row 1, so the reopened book starts that row over rather than at
        ' its second chunk.
        Tick()
        Assert.Equal("甲乙丙丁戊己庚辛壬癸子丑寅卯", Shown())
    End Sub

    <Fact>
    Public Sub Menus_show_and_clear_stop_reading_and_exit_closes_and_saves()
        Start({"第一行", "第二行"})
        Tick()
        ' The tray menu is used from another window, so the text box no longer has focus.
        Using other As New Form
            other.Show()
            ' Show, used while the text box lacks focus, stops reading and clears the text.
            _form.showToolStripMenuItem1.PerformClick()
        End Using
        Assert.False(_form.tmr.Enabled)
        Assert.Equal("", Shown())
        Press(Keys.F12 Or Keys.Shift)
        ' Clear stops a running timer as well as emptying the text.
        _form.clearToolStripMenuItem2.PerformClick()
        Assert.False(_form.tmr.Enabled)
        Assert.Equal("", Shown())
        _form.exitToolStripMenuItem1.PerformClick()
        ' Either outcome of Exit is accepted: a disposed form or a hidden one.
        Assert.True(_form.IsDisposed OrElse Not _form.Visible)
        Assert.Equal("<lastMark><第一行>", Ini()(1))
    End Sub

    <Fact>
    Public Sub Load_errors_are_shown_and_closing_then_saves_nothing()
        ' isdone is true, so a save would write an empty mark.
        Show()
        ' Without an ini, the message is shown and closing creates none.
        Assert.Equal("ini文件不存在", Shown())
        _form.Close()
        Assert.False(File.Exists("cynevel.ini"))

        WriteIni(Path.Combine(_dir, "none.txt"), "某处", "true")
        Show()
        Assert.Equal("xs不存在", Shown())
        _form.Close()
        ' A missing novel leaves the mark as it was, even with isdone true.
        Assert.Equal("<lastMark><某处>", Ini()(1))

        File.WriteAllText("xs.txt", "")
        WriteIni(Path.Combine(_dir, "xs.txt"), "某处", "true")
        Show()
        Assert.Equal("xs里没有东东", Shown())
        ' An empty novel shows its message and never starts the timer.
        Assert.False(_form.tmr.Enabled)
        _form.Close()
        Assert.Equal("<lastMark><某处>", Ini()(1))
    End Sub

    <Fact>
    Public Sub A_mark_not_found_reads_from_row_1()
        Start({"第一行", "第二行"}, lastMark:="别处")
        ' The message stays until the first tick, which shows row 1.
        Assert.Equal("未找到标签页,从头看起", Shown())
        Tick()
        Assert.Equal("第一行", Shown())
    End Sub

    <Fact>
    Public Sub A_finished_book_waits_at_the_last_row_until_a_paging_key()
        Start({"第一行", "第二行"}, lastMark:="", isdone:="true")
        Assert.Equal("上次已看完，按其他有效键继续", Shown())
        Assert.False(_form.tmr.Enabled)
        ' The book waits at its last row, so PageDown followed by a tick shows row 2.
        Press(Keys.PageDown)
        Tick()
        Assert.Equal("第二行", Shown())
        _form.Close()
        ' Skip(1) drops the path line. Reading again clears isdone and saves the row shown as the
        ' mark.
        Assert.Equal({"<lastMark><第二行>", "<isdone><false>"}, Ini().Skip(1))
    End Sub

    <Fact>
    Public Sub GB2PY_maps_first_level_characters_only()
        ' 啊 maps to a and 座 to zuo. 亍 falls outside the first-level range and, like letters,
        ' digits, spaces and commas, comes back unchanged.
        Assert.Equal("azuo亍a 1,", New GB2PY().getAllPY("啊座亍a 1,"))
    End Sub
End Class
