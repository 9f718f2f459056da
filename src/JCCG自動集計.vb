''' <summary>
''' Builds a per-area band table of worked and confirmed contacts from a comma-separated log export.
''' A button handler first takes the input and output paths from two file dialogs, then LoadData
''' reads the export line by line and keeps one pending row of band cells for the current area code.
''' It writes that row to the output file and the list box when the code changes, and once more at
''' the end. The cell style comes from valueAnswer, which Button4 fills from the two text boxes, or
''' from D:\cfgjccg.csv when that file exists; Smaphflag switches to comma-separated cells for phone
''' or spreadsheet use. Records must arrive sorted by code, because rows are flushed only on a
''' change of code and the scan stops at the first code whose first character sorts at or after "5".
''' </summary>
Public Class JCCG自動集計
    ''' <summary>
    ''' Output path from the save dialog; LoadData creates or overwrites this file.
    ''' </summary>
    Dim pathsave As String
    ''' <summary>
    ''' Input export path from the open dialog; LoadData reads it only if the file exists.
    ''' </summary>
    Dim path As String
    ''' <summary>
    ''' TextBox1 and TextBox2 joined by Button4 and read by position in LoadData: character 1 is the
    ''' unworked mark, 2 the confirmed mark, 3 the first QSL mark, and 4 the second. It stays empty
    ''' until Button4 is clicked, and then LoadData keeps its built-in defaults.
    ''' </summary>
    Dim valueAnswer As String
    ''' <summary>
    ''' Length of the current record's code, used both to filter codes and to pad them to six
    ''' characters in the row.
    ''' </summary>
    Dim lenjccg As Byte
    ''' <summary>
    ''' Position of "." in the band text, or 0 when there is none, so only a positive value cuts the
    ''' band down to its whole part.
    ''' </summary>
    Dim dotpos As Byte
    ''' <summary>
    ''' Set to 1 by either dialog when it is cancelled; the click handlers check it after each
    ''' dialog and end the application.
    ''' </summary>
    Dim jumpflag As Byte
    ''' <summary>
    ''' Set to 1 only by Button3. It selects the phone output name, header, separators and "w" cell
    ''' labels, and is not reset anywhere.
    ''' </summary>
    Dim Smaphflag As Byte
    ''' <summary>
    ''' Holds the code of the area whose row waits in stackrow. It stays empty until the first
    ''' tallied record.
    ''' </summary>
    Dim stackjccg As String
    ''' <summary>
    ''' Pending output row. It starts as the header line, so the first change of code writes the
    ''' header before any area row.
    ''' </summary>
    Dim stackrow As String
    ''' <summary>
    ''' Fields of the current record: the code from index 7, the band from index 5, the QSL field
    ''' from index 9 and the address from index 11.
    ''' </summary>
    Dim jccg As String
    Dim band As String
    Dim qsl As String
    Dim calsign As String
    ''' <summary>
    ''' Code padded with spaces to six characters so the colons line up.
    ''' </summary>
    Dim jccgkan As String
    Dim adress As String
    ''' <summary>
    ''' One cell per band column, in the header's order from 1.9 to SAT. Each is reset to the
    ''' unworked mark whenever a new area starts.
    ''' </summary>
    Dim q1 As String
    Dim q3 As String
    Dim q7 As String
    Dim q10 As String
    Dim q14 As String
    Dim q18 As String
    Dim q21 As String
    Dim q24 As String
    Dim q28 As String
    Dim q50 As String
    Dim q145 As String
    Dim q435 As String
    Dim qsat As String
    Dim work As String = "work"
    ''' <summary>
    ''' Shown in the closing dialog after the file is written.
    ''' </summary>
    Dim owari As String = "終了しました"
    ''' <summary>
    ''' First part of the help text: how to export the log, sorted by code, as qsljccg.csv.
    ''' </summary>
    Dim setsu1 As String = "準備" & vbCr & "Hamlogで「検索」「複合条件検索と印刷」「先頭から検索」「JCC/Gコード順」" & vbCr &
        "出力先は｢CSVファイル」、出力ファイル名は [qsljccg.csv]「検索1」「実行」とします。" & vbCr
    ''' <summary>
    ''' Second part: which button makes which output file.
    ''' </summary>
    Dim setsu2 As String = vbCr & "プログラムを起動し、「PC用表開始」又は「スマフォ表示用csv開始」を押すと[qsocg.txt]又は[smaphaja.txt] が出来ます。" & vbCr
    ''' <summary>
    ''' Third part: up to two QSL marks are recognised, "1" in place of "*" switches to frequency
    ''' display, and the phone file is CSV.
    ''' </summary>
    Dim setsu3 As String = vbCr & "備考: QSL受領マークは２種類まで対応しています。交信表示は [*] を [1]にするとスマフォ出力の様に周波数を表示します。 " & vbCr & "smaphaja.txtはCSVファイルです。表計算ソフトに読み込まれます。"
    ''' <summary>
    ''' Whole help text shown by Button5.
    ''' </summary>
    Dim torisetsu As String = setsu1 & setsu2 & setsu3
    Dim value1 As String = "-*"
    Dim value2 As String = "*"

    ''' <summary>
    ''' Shows the open dialog, with qsljccg.csv as the default name. Cancelling sets jumpflag; path
    ''' is assigned in both cases, so callers must check jumpflag before LoadData uses it.
    ''' </summary>
    Private Sub loadFileName()

        ' インスタンスを作成する
        Dim ofd As New OpenFileDialog()
        'はじめのファイル名を指定する
        'はじめに「ファイル名」で表示される文字列を指定する
        ofd.FileName = "qsljccg.csv"
        'はじめに表示されるフォルダを指定する
        ofd.InitialDirectory = "D:\"
        '[ファイルの種類]に表示する選択肢を指定する
        ofd.Filter =
            "HTMLファイル(*.html;*.htm)|*.html;*.htm|すべてのファイル(*.*)|*.*"

        ' [ファイルの種類]ではじめに選択されるものを指定する
        ' 2番目の「すべてのファイル」が選択されているようにする
        ofd.FilterIndex = 2

        ' タイトルを設定する
        ofd.Title = "開くファイルを選択してください"
        ' ダイアログボックスを閉じる前に現在のディレクトリを復元するようにする
        ofd.RestoreDirectory = True
        ' 存在しないファイルの名前が指定されたとき警告を表示する
        ' 既定値はTrueなので指定する必要はない
        ofd.CheckFileExists = True
        ' 存在しないパスが指定されたとき警告を表示する
        ' 既定値はTrueなので指定する必要はない
        ofd.CheckPathExists = True
        ' ダイアログを表示する
        ' OKボタンがクリックされたとき、選択されたファイル名を表示する
        If ofd.ShowDialog() = DialogResult.OK Then
            ' The chosen name goes only to console output; the form itself shows nothing.
            Console.WriteLine(ofd.FileName)
        Else
            jumpflag = 1
        End If
        ' Read after the dialog closes, so LoadData sees the name the user confirmed.
        path = ofd.FileName
    End Sub

    ''' <summary>
    ''' Shows the save dialog with an overwrite prompt. The default name depends on Smaphflag, so
    ''' Button3 sets the flag before calling this.
    ''' </summary>
    Private Sub saveFileName()

        'SaveFileDialogクラスのインスタンスを作成する
        Dim sfd As New SaveFileDialog()

        'はじめのファイル名を指定する
        'はじめに「ファイル名」で表示される文字列を指定する
        sfd.FileName = "qsocg.txt"
        ' The phone output keeps its own default name, so a PC table file is not overwritten by
        ' accident.
        If Smaphflag = 1 Then
            sfd.FileName = "smaphaja.txt"
        End If

        'はじめに表示されるフォルダを指定する
        sfd.InitialDirectory = "D:\"

        '[ファイルの種類]に表示される選択肢を指定する
        sfd.Filter =
            "HTMLファイル(*.html;*.htm)|*.html;*.htm|すべてのファイル(*.*)|*.*"
        '[ファイルの種類]ではじめに選択されるものを指定する
        '2番目の「すべてのファイル」が選択されているようにする
        sfd.FilterIndex = 2
        'タイトルを設定する
        sfd.Title = "保存先のファイルを選択してください"
        'ダイアログボックスを閉じる前に現在のディレクトリを復元するようにする
        sfd.RestoreDirectory = True
        '既に存在するファイル名を指定したとき警告する
        '既定値でTrueなので指定する必要はない
        sfd.OverwritePrompt = True
        '存在しないパスが指定されたとき警告を表示する
        '既定値でTrueなので指定する必要はない
        sfd.CheckPathExists = True

        'ダイアログを表示する
        'OKボタンがクリックされたとき、選択されたファイル名を表示する
        If sfd.ShowDialog() = DialogResult.OK Then
            ' As in loadFileName, the name is echoed only to the console.
            Console.WriteLine(sfd.FileName)
        Else
            ' Cancel is reported only through jumpflag; the caller decides to end the application.
            jumpflag = 1
        End If
        ' Taken even on cancel, but never used then, because the caller ends first.
        pathsave = sfd.FileName

    End Sub

    ''' <summary>
    ''' Tallies the export into area rows. It sets up the marks and layout, resets the band cells,
    ''' then streams records: it filters each one, reduces its QSL field to confirmed, worked or
    ''' other, flushes the pending row on a change of code, updates one band cell and rebuilds the
    ''' pending row. It stops at the first code sorting at or after "5", writes the last row, shows
    ''' the record count and closes the form.
    ''' </summary>
    Private Sub LoadData()
        Dim i As Integer
        Dim id As Integer
        Dim comma As Char()
        Dim message As String
        Dim qslmark2 As String
        Dim devider As String
        Dim freqflag As Byte
        Dim qslmark1 As String
        Dim wsubd As String
        Dim fix As String
        Dim yet As String
        Dim touh As String
        ' Fixed settings location, which takes precedence over the text boxes.
        Dim pathconfirmdsk As String = "D:\cfgjccg.csv"
        'qso間を間隔を調整のため"-"に置き換えて処理をする。
        comma = ",".ToCharArray()
        ' i counts area rows since the last header; id counts input lines read.
        i = 0
        id = 0
        freqflag = 0
        ' Default QSL marks are "*" and "e"; a record whose reduced QSL field equals either one
        ' counts as confirmed.
        qslmark1 = "*"
        qslmark2 = "e"
        ' "W" marks a band as worked but not confirmed; it is given to records whose QSL field has
        ' one or two characters.
        touh = "W"
        ' Non-frequency layout: two spaces after the colon and before the address, four spaces
        ' between cells.
        devider = Space(2)
        wsubd = Space(4)
        message = q1 & q3 & q7 & q10 & q14 & q18 & q21 & q24 & q28 & q50 & q145 & q435 & qsat
        ' The phone header stamps the run's date and time into the first cell.
        If Smaphflag = 1 Then
            stackrow = "QSO and QSL,,,,,,,,,,,,,, " & DateString & " " & TimeOfDay
        Else
            stackrow = "    　　1.9  3.5   7   10   14   18   21   24   28   50   145  435  SAT"
        End If
        '系単位の処理を継続するためcsvファイルには末尾コンマが必要
        Dim sw As New System.IO.StreamWriter(pathsave, False, System.Text.Encoding.Default)
        ' Defaults: "-" for an unworked cell and "*" for a confirmed one.
        fix = "-"
        yet = "*"
        ' Example: "-**" gives fix "-", yet "*" and qslmark1 "*".
        If Len(valueAnswer) <> 0 Then
            fix = Mid(valueAnswer, 1, 1)
            yet = Mid(valueAnswer, 2, 1)
            qslmark1 = Mid(valueAnswer, 3, 1)
        End If
        ' A confirmed mark of "1" selects frequency display. The unworked mark is widened to " - "
        ' so it matches three-character labels such as " 7 ".
        If yet = "1" Then
            freqflag = 1
            fix = " - "
        End If
        ' The second QSL mark is taken only when valueAnswer is exactly 4 characters. For example,
        ' "-*" & "*E" = "-**E" gives fix "-", yet "*", qslmark1 "*", qslmark2 "E". With a longer
        ' TextBox2 value, qslmark2 keeps "e". The positions assume TextBox1 holds exactly two
        ' characters.
        If Len(valueAnswer) = 4 Then
            qslmark2 = Mid(valueAnswer, 4, 1)
        End If
        ' The settings file overrides valueAnswer entirely. Its first line must have at least four
        ' comma-separated fields, in the order fix, yet, qslmark1, qslmark2. Its fix value is used
        ' as written, without the three-character padding applied above.
        If My.Computer.FileSystem.FileExists(pathconfirmdsk) Then
            Dim reader As New System.IO.StreamReader(pathconfirmdsk, System.Text.Encoding.Default)
            Dim cfgline As String = reader.ReadLine
            reader.Close()
            Dim cfgdata() As String
            ' Split on plain commas, so the file's fields carry no quoting.
            cfgdata = cfgline.Split(comma)
            fix = cfgdata(0)
            yet = cfgdata(1)
            qslmark1 = cfgdata(2)
            qslmark2 = cfgdata(3)
            ' As with the text boxes, "1" in the second field selects frequency display.
            If cfgdata(1) = "1" Then
                freqflag = 1
            End If
        End If
        ' This runs before the phone block below, so the phone header survives unless the settings
        ' themselves asked for frequency display.
        If freqflag = 1 Then
            stackrow = "JCCG　Confirm Data "
        End If

        ' Smartphone output always uses frequency display, with an empty cell for an unworked
        ' band, from the first area on.
        If Smaphflag = 1 Then
            fix = ""
            freqflag = 1
        End If

        ' Cells start as the unworked mark for the first area; later areas are reset when the row
        ' is flushed.
        q1 = fix
        q3 = fix
        q7 = fix
        q10 = fix
        q14 = fix
        q18 = fix
        q21 = fix
        q24 = fix
        q28 = fix
        q50 = fix
        q145 = fix
        q435 = fix
        qsat = fix

        ' With no input file, nothing is tallied and no count is shown, but the form still closes
        ' below.
        If My.Computer.FileSystem.FileExists(path) Then

            Dim reader As New System.IO.StreamReader(path, System.Text.Encoding.Default)
            ' Peek returns -1 at end of file, so every line is read unless the stop rule below
            ' exits first.
            While reader.Peek > -1
                Dim record As String = reader.ReadLine
                Dim data() As String

                ' Split on plain commas; each line needs at least twelve fields, and a field
                ' holding a comma would shift the later indexes.
                data = record.Split(comma)
                jccg = data(7)
                band = data(5)
                qsl = data(9)
                adress = data(11)
                ' Quotes are stripped only from the address, because it is printed as is at the
                ' end of the row.
                adress = adress.Replace("""", "")
                ' An address containing "*" or full-width "＊" excludes the record. The empty Then
                ' branch falls through to nextrec, the same as the GoTo below.
                If InStr(adress, "*") <> 0 Then
                Else
                    If InStr(adress, "＊") <> 0 Then
                        GoTo nextrec
                    End If
                    ' Measured before the empty check, so the padding at makerow uses this
                    ' record's length.
                    lenjccg = Len(jccg)
                    If jccg = "" Then
                        GoTo nextrec
                    End If
                    ' Only codes of four or of six or more characters are tallied. Five-character
                    ' codes jump away, and shorter ones fall past End If.
                    If lenjccg >= 4 Then
                        If lenjccg = 5 Then
                            GoTo nextrec
                        End If
                        ' The QSL field is reduced to one character: a five-character field gives
                        ' its 4th, a three-character field its 3rd, and one or two characters mean
                        ' worked. Other lengths are compared whole, so for example a
                        ' three-character field "xy*" becomes "*".
                        If Len(qsl) = 5 Then
                            qsl = Mid(qsl, 4, 1)
                        ElseIf Len(qsl) = 3 Then
                            qsl = Mid(qsl, 3, 1)
                        ElseIf Len(qsl) = 2 Or Len(qsl) = 1 Then
                            qsl = touh
                        End If
                        ' A "$" mark drops the record from the table entirely.
                        If qsl = "$" Then
                            GoTo nextrec
                        End If
                        ' Both QSL marks become the confirmed mark, so the band logic compares
                        ' against a single value.
                        If qsl = qslmark1 Or qsl = qslmark2 Then
                            qsl = yet
                        End If
                        '1行記入する
                        If jccg <> stackjccg Then
                            message = stackrow
                            If stackrow <> "" Then
                                ListBox1.Items.Add(message)
                                ListBox1.Items.Add(adress)
                                sw.WriteLine(message)
                                ' i counts rows written since the last header.
                                i = i + 1
                                q1 = fix
                                q3 = fix
                                q7 = fix
                                q10 = fix
                                q14 = fix
                                q18 = fix
                                q21 = fix
                                q24 = fix
                                q28 = fix
                                q50 = fix
                                q145 = fix
                                q435 = fix
                                qsat = fix
                                ' In the non-frequency layout the band header repeats after every
                                ' 40 rows; frequency cells carry their own labels, so they skip
                                ' the repeat.
                                If i >= 40 And freqflag <> 1 Then
                                    sw.WriteLine("        1.9  3.5   7   10   14   18   21   24   28   50   145  435  SAT")
                                    i = 0
                                End If

                            End If
                        End If
                        '表示周波数を再セット
                        dotpos = InStr(band, ".")
                        If dotpos > 0 Then
                            band = Mid(band, 1, dotpos - 1)
                        End If
                        ' Six or more characters before the dot count as satellite. This is
                        ' checked first, and "SAT" matches none of the prefix rules after it.
                        If Len(band) >= 6 Then
                            band = "SAT"
                        End If
                        If Mid(band, 1, 2) = "29" Then
                            band = "28"
                        End If
                        If Mid(band, 1, 2) = "43" Then
                            band = "435"
                        End If
                        If Mid(band, 1, 3) = "144" Then
                            band = "145"
                        End If
                        ' Any band starting with "5" goes to the 50 column. A key that fits no
                        ' Case below, such as "1200", leaves the cells unchanged, but the row is
                        ' still rebuilt.
                        If Mid(band, 1, 1) = "5" Then
                            band = "50"
                        End If
                        ' The separators are set per record, from the mode.
                        If freqflag = 1 Then
                            If Smaphflag = 1 Then
                                devider = ","
                                wsubd = ","
                            ElseIf Smaphflag = 0 Then
                                devider = Space(0)
                                wsubd = Space(2)
                            End If
                            ' Frequency display: a confirmed record writes the band's label, and
                            ' that cell is final. A worked record writes W only while the cell is
                            ' not confirmed, and any other mark leaves the cell as it is.
                            Select Case band
                                Case "1"
                                    '一度交信のチェック
                                    If q1 = "1.9" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q1 = "1.9"
                                    ElseIf qsl = touh Then
                                        ' On the PC, a three-character " W " keeps the column
                                        ' width; the phone shows the band with a trailing "w"
                                        ' instead.
                                        q1 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q1 = "1.9w"
                                        End If
                                    End If
                                Case "3"
                                    '一度交信のチェック
                                    If q3 = "3.5" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q3 = "3.5"
                                    ElseIf qsl = touh Then
                                        q3 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q3 = "3.5w"
                                        End If

                                    End If

                                Case "7"
                                    '一度交信のチェック
                                    If Trim(q7) = "7" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q7 = " 7 "
                                    ElseIf qsl = touh Then
                                        q7 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q7 = "7w"
                                        End If
                                    End If

                                Case "10"
                                    '一度交信のチェック
                                    If Trim(q10) = "10" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q10 = " 10"
                                    ElseIf qsl = touh Then
                                        q10 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q10 = "10w"
                                        End If

                                    End If

                                Case "14"
                                    '一度交信のチェック
                                    If Trim(q14) = "14" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q14 = " 14"
                                    ElseIf qsl = touh Then
                                        q14 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q14 = "14w"
                                        End If
                                    End If

                                Case "18"
                                    '一度交信のチェック
                                    If Trim(q18) = "18" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q18 = " 18"
                                    ElseIf qsl = touh Then
                                        q18 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q18 = "18w"
                                        End If
                                    End If

                                Case "21"
                                    '一度交信のチェック
                                    If Trim(q21) = "21" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q21 = " 21"
                                    ElseIf qsl = touh Then
                                        q21 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q21 = "21w"
                                        End If
                                    End If
                                Case "24"
                                    '一度交信のチェック
                                    If Trim(q24) = "24" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q24 = " 24"
                                    ElseIf qsl = touh Then
                                        q24 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q24 = "24w"
                                        End If
                                    End If
                                Case "28"
                                    '一度交信のチェック
                                    If Trim(q28) = "28" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q28 = " 28"
                                    ElseIf qsl = touh Then
                                        q28 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q28 = "28w"
                                        End If

                                    End If
                                Case "50"
                                    '一度交信のチェック
                                    If Trim(q50) = "50" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q50 = " 50"
                                    ElseIf qsl = touh Then
                                        q50 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q50 = "50w"
                                        End If

                                    End If
                                Case "145"
                                    '一度交信のチェック
                                    If q145 = "145" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q145 = "145"
                                    ElseIf qsl = touh Then
                                        q145 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q145 = "145w"
                                        End If

                                    End If
                                Case "435"
                                    '一度交信のチェック
                                    If q435 = "435" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q435 = "435"
                                    ElseIf qsl = touh Then
                                        q435 = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            q435 = "435w"
                                        End If

                                    End If
                                Case "SAT"
                                    '一度交信のチェック
                                    If qsat = "SAT" Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        qsat = "SAT"
                                    ElseIf qsl = touh Then
                                        qsat = " " & touh & " "
                                        If Smaphflag = 1 Then
                                            qsat = "Satw"
                                        End If

                                    End If

                            End Select

                        Else
                            ' Mark display: the cell takes the confirmed or worked character
                            ' itself. Once confirmed it is final, so records for 7 carrying "W"
                            ' then "*" leave "*", and so does the reverse order.
                            Select Case band

                                Case "1"
                                    '一度交信のチェック
                                    If q1 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q1 = yet
                                    ElseIf qsl = touh Then
                                        q1 = touh
                                    End If
                                Case "3"
                                    '一度交信のチェック
                                    If q3 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q3 = yet
                                    ElseIf qsl = touh Then
                                        q3 = touh
                                    End If
                                Case "7"
                                    '一度交信のチェック
                                    If q7 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q7 = yet
                                    ElseIf qsl = touh Then
                                        q7 = touh
                                    End If
                                Case "10"
                                    '一度交信のチェック
                                    If q10 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q10 = yet
                                    ElseIf qsl = touh Then
                                        q10 = touh
                                    End If
                                Case "14"
                                    '一度交信のチェック
                                    If q14 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q14 = yet
                                    ElseIf qsl = touh Then
                                        q14 = touh
                                    End If
                                Case "18"
                                    '一度交信のチェック
                                    If q18 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q18 = yet
                                    ElseIf qsl = touh Then
                                        q18 = touh
                                    End If
                                Case "21"
                                    '一度交信のチェック
                                    If q21 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q21 = yet
                                    ElseIf qsl = touh Then
                                        q21 = touh
                                    End If
                                Case "24"
                                    '一度交信のチェック
                                    If q24 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q24 = yet
                                    ElseIf qsl = touh Then
                                        q24 = touh
                                    End If
                                Case "28"
                                    '一度交信のチェック
                                    If q28 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q28 = yet
                                    ElseIf qsl = touh Then
                                        q28 = touh
                                    End If
                                Case "29"
                                    '一度交信のチェック
                                    If q28 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q28 = yet
                                    ElseIf qsl = touh Then
                                        q28 = touh
                                    End If
                                Case "50"
                                    '一度交信のチェック
                                    If q50 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q50 = yet
                                    ElseIf qsl = touh Then
                                        q50 = touh
                                    End If
                                Case "144"
                                    '一度交信のチェック
                                    If q145 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q145 = yet
                                    ElseIf qsl = touh Then
                                        q145 = touh
                                    End If
                                Case "145"
                                    '一度交信のチェック
                                    If q145 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q145 = yet
                                    ElseIf qsl = touh Then
                                        q145 = touh
                                    End If
                                Case "435"
                                    '一度交信のチェック
                                    If q435 = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        q435 = yet
                                    ElseIf qsl = touh Then
                                        q435 = touh
                                    End If
                                Case "SAT"
                                    '一度交信のチェック
                                    If qsat = yet Then
                                        GoTo makerow
                                    End If
                                    '更新する
                                    If qsl = yet Then
                                        qsat = yet
                                    ElseIf qsl = touh Then
                                        qsat = touh
                                    End If
                            End Select
                        End If
' Reached by falling through or by the jumps for an already confirmed band; either way the pending
' row is rebuilt from the current cells.
makerow:
                        ' Pads to six characters, so "1001" gets two spaces; this assumes codes of
                        ' at most six characters.
                        jccgkan = jccg & Space(6 - lenjccg)
                        ' Removes the padding from the phone cells. For example, " 10" becomes
                        ' "10" and " 7 " becomes "7"; the stored value keeps matching the Trim
                        ' checks above.
                        If Smaphflag = 1 Then
                            '少しすっきりさせる。
                            q7 = LTrim(q7)
                            q7 = RTrim(q7)
                            q10 = LTrim(q10)
                            q14 = LTrim(q14)
                            q18 = LTrim(q18)
                            q21 = LTrim(q21)
                            q24 = LTrim(q24)
                            q28 = LTrim(q28)
                            q50 = LTrim(q50)
                        End If
                        ' Row layout is code, colon, separator, thirteen cells, separator,
                        ' address. On the phone, with empty unworked cells, that gives fourteen
                        ' commas, the same count as the phone header. In the default PC layout it
                        ' gives "1001  :  -    -    *    -" and so on up to the address.
                        message = jccgkan & ":" & devider & q1 & wsubd & q3 & wsubd & q7 & wsubd & q10 & wsubd & q14 & wsubd _
                                  & q18 & wsubd & q21 & wsubd & q24 & wsubd & q28 & wsubd & q50 & wsubd & q145 & wsubd _
                                  & q435 & wsubd & qsat & devider & adress
                        ' The row is rebuilt after every record of the area and kept here until
                        ' the next change of code, or the end of the scan, writes it.
                        stackrow = message
                        ' Remembering the code lets the next record detect a change of area.
                        stackjccg = jccg
                    End If
                End If
nextrec:
                ' Codes arrive sorted, so the first code whose first character sorts at or after
                ' "5" ends the scan; a letter-initial code stops it too. An empty code gives ""
                ' and continues. The stopping record is tallied first if it passes the filters,
                ' but it is not counted in id.
                If Mid(jccg, 1, 1) >= "5" Then
                    Exit While
                End If
                id = id + 1
            End While
            ' The last area's row is still waiting, unless the record that stopped the scan was
            ' tallied and its own row replaced it.
            If stackjccg <> "" And Mid(stackjccg, 1, 1) < "5" Then
                ' The list box and the file get the same final row.
                ListBox1.Items.Add(stackrow)
                sw.WriteLine(stackrow)
            End If
            reader.Close()
            sw.Close()

            ' The count includes every line read, skipped ones too, apart from the record that
            ' stopped the scan.
            MessageBox.Show(id, "入力件数")
            MessageBox.Show(owari, "一覧表作成")
        End If
        ' Closes the form after a single run, so each form instance produces at most one output
        ' file.
        Close()

    End Sub

    ''' <summary>
    ''' Makes the PC table. Cancelling either dialog ends the whole application through End, and
    ''' Smaphflag is left as it is.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        loadFileName()
        If jumpflag = 1 Then
            jumpflag = 0
            End
        End If
        saveFileName()
        If jumpflag = 1 Then
            jumpflag = 0
            End
        End If
        LoadData()
    End Sub

    ''' <summary>
    ''' Closes the form without producing output.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

    Private Sub JCCG自動集計_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Makes the phone CSV. The flag is set before saveFileName, so that dialog offers
    ''' smaphaja.txt.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Smaphflag = 1
        loadFileName()
        If jumpflag = 1 Then
            jumpflag = 0
            End
        End If
        saveFileName()
        If jumpflag = 1 Then
            jumpflag = 0
            End
        End If
        LoadData()
    End Sub

    ''' <summary>
    ''' Reads the two text boxes, substitutes "-*" and "*" when they are empty, shows the values
    ''' used, and joins them into valueAnswer. It has to be clicked before Button1 or Button3. For
    ''' example, "-1" and "*" give "-1*", which selects frequency display. The locals declared here
    ''' shadow the fields of the same names.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim value1 As String = "-*"
        Dim value2 As String = "*"

        value1 = TextBox1.Text
        If value1 = "" Then
            value1 = "-*"
        End If
        TextBox1.Text = value1
        value2 = TextBox2.Text
        If value2 = "" Then
            value2 = "*"
        End If
        TextBox2.Text = value2
        valueAnswer = value1 & value2

    End Sub

    ''' <summary>
    ''' Shows the help text built from the three parts above.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        MessageBox.Show(torisetsu, "簡易ヘルプ")

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub

    Private Sub Label7_Click(sender As Object, e As EventArgs) Handles Label7.Click

    End Sub
End Class
