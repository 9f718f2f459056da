''' <summary>
''' Tests drive the JCCG自動集計 window end to end: each test writes contacts to a temp input file,
''' clicks a button, and checks the output file, the list box and what the other windows showed.
''' Answer is the shared engine: a timer, ticking while the clicked button's modal windows are open,
''' fills in file names from a queue, accepts message boxes and closes other windows, logging each
''' into seen. Tally builds on Answer by feeding the input path to the first file dialog and the
''' input path plus ".txt" to the second. Each test gets a fresh instance, so form, seen and the
''' temp file are per test, and Dispose removes the files.
''' </summary>
Public Class JobTests
    Implements IDisposable

    Private ReadOnly form As New JCCG自動集計()
    ' What the other windows showed: the name each file dialog offered, "title: text" of each
    ' message box, the title of any other window.
    Private ReadOnly seen As New List(Of String)
    ''' <summary>
    ''' GetTempFileName creates an empty file, so Dispose must delete it as well as the ".txt"
    ''' output beside it.
    ''' </summary>
    Private ReadOnly input As String = Path.GetTempFileName()
    ''' <summary>
    ''' Expected first line of mark-mode output: the thirteen band columns, led by four ASCII and
    ''' two full-width spaces.
    ''' </summary>
    Private ReadOnly header As String = "    　　1.9  3.5   7   10   14   18   21   24   28   50   145  435  SAT"

    Public Sub New()
        ' The window must be shown before its buttons are clicked and before it can count as an
        ' open form the timer skips.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        File.Delete(input)
        File.Delete(input & ".txt")
    End Sub

    ' One contact as the logging program exports it: band in field 6, code 8, QSL 10, address 12.
    Private Shared Function Rec(freq As String, code As String, qsl As String, qth As String) As String
        Return "JA1AAA,26/01/02,12:00J,59,59," & freq & ",SSB," & code & ",," & qsl & ",Taro," & qth & ",,"
    End Function

    ' Runs act while a timer answers the windows it opens: a file dialog gets the next of files,
    ' a message box OK, another window is closed.
    Private Sub Answer(act As Action, ParamArray files As String())
        ' Dequeue throws InvalidOperationException if more file dialogs open than names were
        ' given.
        Dim names As New Queue(Of String)(files)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                ' The last entry of OpenForms is taken as the window in front, which is the dialog
                ' the clicked button is waiting on.
                Dim top = Application.OpenForms(Application.OpenForms.Count - 1)
                If top Is form OrElse top.IsDisposed Then Return
                ' The exact-type check skips ComboBox subclasses, and only an editable DropDown
                ' box counts, so that only the box where a name is typed is matched.
                Dim box = top.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                If box IsNot Nothing Then
                    seen.Add(box.Text)
                    box.Text = names.Dequeue()
                    top.AcceptButton.PerformClick()
                ElseIf top.AcceptButton IsNot Nothing Then
                    ' A message box's text is read through reflection from its non-public
                    ' msgbox_text field, because the box has no public property for it.
                    seen.Add(top.Text & ": " & CStr(top.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(top)))
                    top.AcceptButton.PerformClick()
                Else
                    seen.Add(top.Text)
                    top.Close()
                End If
            End Sub
        timer.Start()
        ' The timer's Tick is raised through the message loop on this thread, so it only fires
        ' while act sits in a modal window that pumps messages, and the timer is disposed as soon
        ' as act returns.
        act()
        timer.Dispose()
    End Sub

    ' Clicks button with the contacts as input file; returns the lines of the output file.
    Private Function Tally(button As Button, ParamArray contacts As String()) As String()
        File.WriteAllLines(input, contacts)
        Answer(AddressOf button.PerformClick, input, input & ".txt")
        ' Both tally buttons close the main window when they finish, so the output is read only
        ' after that is confirmed.
        Assert.True(form.IsDisposed)
        Return File.ReadAllLines(input & ".txt")
    End Function

    <Fact>
    Public Sub StartOpensTheMainWindow()
        ' A separate main window is started here; the timer closes it because it is not form,
        ' leaving only its title in seen.
        Answer(Sub() Call New Global.JCCGWorked.My.MyApplication().Run(New String() {}))
        Assert.Equal({"AJA集計Ver2.0231"}, seen)
    End Sub

    <Fact>
    Public Sub PcTableMarksConfirmedAndWorkedBands()
        Dim lines = Tally(form.Button1, Rec("7.025", "", "J *", "Nowhere"), Rec("7.025", "1001", "J *", "Tokyo"),
                          Rec("14.1", "1001", "J", "Tokyo"), Rec("145.0", "2001", "J *", "Osaka"))
        Dim tokyo = "1001  :  -    -    *    -    W    -    -    -    -    -    -    -    -  Tokyo"
        Dim osaka = "2001  :  -    -    -    -    -    -    -    -    -    -    *    -    -  Osaka"
        Assert.Equal({header, tokyo, osaka}, lines)
        Assert.Equal({header, "Tokyo", tokyo, "Osaka", osaka}, form.ListBox1.Items.Cast(Of String)())
        ' The record with an empty code is still counted in the four, though it gives no row.
        Assert.Equal({"qsljccg.csv", "qsocg.txt", "入力件数: 4", "一覧表作成: 終了しました"}, seen)
    End Sub

    <Fact>
    Public Sub SmartphoneCsvNamesBandsAndLeavesOthersEmpty()
        Dim lines = Tally(form.Button3, Rec("7.025", "", "J *", "Nowhere"), Rec("7.025", "1001", "J *", "Tokyo"), Rec("7.1", "1001", "J", "Tokyo"),
                          Rec("145.0", "1001", "J *", "Tokyo"), Rec("3.5", "2001", "J", "Nagoya"), Rec("50.1", "50001", "J *", "End"))
        Assert.StartsWith("QSO and QSL,,,,,,,,,,,,,, ", lines(0))
        ' Worked-only contacts show the band with a trailing w, and the 50001 record gives no row.
        Assert.Equal({"1001  :,,,7,,,,,,,,145,,,Tokyo", "2001  :,,3.5w,,,,,,,,,,,,Nagoya"}, lines.Skip(1))
        Assert.Equal("smaphaja.txt", seen(1))
    End Sub

    <Fact>
    Public Sub MarksSetFrequencyDisplayAndSecondQslMark()
        form.TextBox1.Text = ""
        form.Button4.PerformClick()
        ' An emptied TextBox1 is reset to the default marks "-*" by Button4.
        Assert.Equal("-*", form.TextBox1.Text)
        form.TextBox1.Text = "-1"
        form.TextBox2.Text = "*E"
        form.Button4.PerformClick()
        Dim lines = Tally(form.Button1, Rec("7.0", "1001", "J E", "Tokyo"), Rec("145.0", "1001", "J", "Tokyo"), Rec("50.1", "5001", "J *", "End"))
        ' With these marks the header changes, a QSL mark E shows the band "7", and an unconfirmed
        ' contact shows W.
        Assert.Equal({"JCCG　Confirm Data ", "1001  : -    -    7    -    -    -    -    -    -    -    W    -    - Tokyo"}, lines)
    End Sub

    <Fact>
    Public Sub SettingsFileOverridesTheMarks()
        ' Written at a fixed path and deleted in Finally, so that other tests still see the
        ' default marks.
        File.WriteAllText("D:\cfgjccg.csv", "o,x,E,F")
        Try
            Dim lines = Tally(form.Button1, Rec("7.0", "", "", "Nowhere"), Rec("7.0", "1001", "J E", "Tokyo"), Rec("14.0", "1001", "J F", "Tokyo"),
                              Rec("21.0", "1001", "J", "Tokyo"), Rec("50.1", "5001", "J *", "End"))
            Assert.Equal({header, "1001  :  o    o    x    o    x    o    W    o    o    o    o    o    o  Tokyo"}, lines)
        Finally
            File.Delete("D:\cfgjccg.csv")
        End Try
    End Sub

    <Fact>
    Public Sub HelpShowsTheInstructions()
        Answer(AddressOf form.Button5.PerformClick)
        Assert.StartsWith("簡易ヘルプ: 準備", seen.Single())
    End Sub

    <Fact>
    Public Sub StopClosesTheProgram()
        form.Button2.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub SkippedRecordsAndTheStopAtCodeFive()
        Dim lines = Tally(form.Button1, Rec("7.0", "", "J *", "NoCode"), Rec("7.0", "1001", "J *", "Tokyo*"), Rec("7.0", "1002", "J *", "Tokyo＊"),
                          Rec("7.0", "01003", "J *", "Gun"), Rec("7.0", "1004", "J $", "Dollar"), Rec("7.0", "1005", "J *", "Kept"),
                          Rec("7.0", "5001", "J *", "Stop"), Rec("7.0", "1006", "J *", "After"))
        ' Only 1005 survives: empty code, asterisks in the name, a leading zero, an unknown QSL
        ' mark, and everything from 5001 on are left out.
        Assert.Equal({header, "1005  :  -    -    *    -    -    -    -    -    -    -    -    -    -  Kept"}, lines)
        Assert.Equal("入力件数: 6", seen(2))
    End Sub

    <Fact>
    Public Sub BandsMapToTheirColumns()
        Dim lines = Tally(form.Button3, Rec("1.9", "1001", "J *", "Tokyo"), Rec("3.5", "1001", "J *", "Tokyo"), Rec("29.1", "1001", "J *", "Tokyo"),
                          Rec("144.1", "1001", "J *", "Tokyo"), Rec("430.5", "1001", "J *", "Tokyo"), Rec("51.0", "1001", "J *", "Tokyo"),
                          Rec("1234567", "1001", "J *", "Tokyo"), Rec("50.1", "5001", "J *", "End"))
        Assert.StartsWith("QSO and QSL,,,,,,,,,,,,,, ", lines(0))
        Assert.Equal({"1001  :,1.9,3.5,,,,,,,28,50,145,435,SAT,Tokyo"}, lines.Skip(1))
    End Sub

    <Fact>
    Public Sub QslMarkIsTakenByFieldLength()
        Dim lines = Tally(form.Button1, Rec("7.0", "1001", "JE *x", "Tokyo"), Rec("14.0", "1001", "J *", "Tokyo"), Rec("21.0", "1001", "JE", "Tokyo"),
                          Rec("28.0", "1001", "JE *", "Tokyo"), Rec("10.1", "1001", "", "Tokyo"), Rec("50.1", "5001", "J *", "End"))
        ' "JE *x" and "J *" give *, "JE" gives W, while "JE *" and an empty field give -.
        Assert.Equal({header, "1001  :  -    -    *    -    *    -    W    -    -    -    -    -    -  Tokyo"}, lines)
    End Sub

    <Fact>
    Public Sub MarkModeRepeatsTheHeaderAfterFortyRows()
        Dim contacts = Enumerable.Range(1001, 42).Select(Function(code) Rec("7.0", CStr(code), "J *", "Tokyo")).Append(Rec("7.0", "5001", "J *", "End"))
        Dim lines = Tally(form.Button1, contacts.ToArray())
        Assert.Equal(44, lines.Length)
        ' The repeated header is the 41st line and uses eight ASCII spaces instead of the first
        ' header's mixed spacing.
        Assert.Equal("        1.9  3.5   7   10   14   18   21   24   28   50   145  435  SAT", lines(40))
    End Sub
End Class
