' Turns MML text typed or loaded into the MMLText box into a C array of {frequency, milliseconds}
' pairs, shown in ToneText, and can wrap that array in a small Arduino sketch. The constructor
' fills three lookup tables that makeTone needs for every note: note name to value, and
' one-semitone steps up and down. Data flows from MMLText through makeTone into ToneText, and from
' there to a file through SaveTone. mmlFileName is shared by the load, save, clear and tone-save
' handlers. Both kinds of file are read and written as Shift_JIS.
Imports System
Imports System.IO

Public Class MainForm
    '
    Public mmlFileName As String = ""
    ''' <summary>
    ''' Keys are a pitch name plus an octave digit, with "S" marking a sharp (for example "A4" or
    ''' "CS5"), and run from C1 to DS8. makeTone builds keys in exactly this form. The value becomes
    ''' the first element of each melody pair, which the generated sketch passes to tone() as the
    ''' frequency.
    ''' </summary>
    Private tone As New Hashtable
    ''' <summary>
    ''' Maps each of the twelve pitch names one semitone up. B wraps to C, so a caller that gets C
    ''' back must raise the octave itself.
    ''' </summary>
    Private toneS As New Hashtable
    ''' <summary>
    ''' Maps each pitch name one semitone down. C wraps to B, so a caller that gets B back must
    ''' lower the octave itself.
    ''' </summary>
    Private toneF As New Hashtable
    '
    Public Sub New()
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
        'テーブル作成
        tone.Add("C1", 33)
        tone.Add("CS1", 35)
        tone.Add("D1", 37)
        tone.Add("DS1", 39)
        tone.Add("E1", 41)
        tone.Add("F1", 44)
        tone.Add("FS1", 46)
        tone.Add("G1", 49)
        tone.Add("GS1", 52)
        tone.Add("A1", 55)
        tone.Add("AS1", 58)
        tone.Add("B1", 62)
        tone.Add("C2", 65)
        tone.Add("CS2", 69)
        tone.Add("D2", 73)
        tone.Add("DS2", 78)
        tone.Add("E2", 82)
        tone.Add("F2", 87)
        tone.Add("FS2", 93)
        tone.Add("G2", 98)
        tone.Add("GS2", 104)
        tone.Add("A2", 110)
        tone.Add("AS2", 117)
        tone.Add("B2", 123)
        tone.Add("C3", 131)
        tone.Add("CS3", 139)
        tone.Add("D3", 147)
        tone.Add("DS3", 156)
        tone.Add("E3", 165)
        tone.Add("F3", 175)
        tone.Add("FS3", 185)
        tone.Add("G3", 196)
        tone.Add("GS3", 208)
        tone.Add("A3", 220)
        tone.Add("AS3", 233)
        tone.Add("B3", 247)
        tone.Add("C4", 262)
        tone.Add("CS4", 277)
        tone.Add("D4", 294)
        tone.Add("DS4", 311)
        tone.Add("E4", 330)
        tone.Add("F4", 349)
        tone.Add("FS4", 370)
        tone.Add("G4", 392)
        tone.Add("GS4", 415)
        tone.Add("A4", 440)
        tone.Add("AS4", 466)
        tone.Add("B4", 494)
        tone.Add("C5", 523)
        tone.Add("CS5", 554)
        tone.Add("D5", 587)
        tone.Add("DS5", 622)
        tone.Add("E5", 659)
        tone.Add("F5", 698)
        tone.Add("FS5", 740)
        tone.Add("G5", 784)
        tone.Add("GS5", 831)
        tone.Add("A5", 880)
        tone.Add("AS5", 932)
        tone.Add("B5", 988)
        tone.Add("C6", 1047)
        tone.Add("CS6", 1109)
        tone.Add("D6", 1175)
        tone.Add("DS6", 1245)
        tone.Add("E6", 1319)
        tone.Add("F6", 1397)
        tone.Add("FS6", 1480)
        tone.Add("G6", 1568)
        tone.Add("GS6", 1661)
        tone.Add("A6", 1760)
        tone.Add("AS6", 1865)
        tone.Add("B6", 1976)
        tone.Add("C7", 2093)
        tone.Add("CS7", 2217)
        tone.Add("D7", 2349)
        tone.Add("DS7", 2489)
        tone.Add("E7", 2637)
        tone.Add("F7", 2794)
        tone.Add("FS7", 2960)
        tone.Add("G7", 3136)
        tone.Add("GS7", 3322)
        tone.Add("A7", 3520)
        tone.Add("AS7", 3729)
        tone.Add("B7", 3951)
        tone.Add("C8", 4186)
        tone.Add("CS8", 4435)
        tone.Add("D8", 4699)
        tone.Add("DS8", 4978)
        'シャープ 変換テーブル
        toneS.Add("C", "CS")
        toneS.Add("CS", "D")
        toneS.Add("D", "DS")
        toneS.Add("DS", "E")
        toneS.Add("E", "F")
        toneS.Add("F", "FS")
        toneS.Add("FS", "G")
        toneS.Add("G", "GS")
        toneS.Add("GS", "A")
        toneS.Add("A", "AS")
        toneS.Add("AS", "B")
        toneS.Add("B", "C")
        'フラット　変換テーブル
        toneF.Add("C", "B")
        toneF.Add("CS", "C")
        toneF.Add("D", "CS")
        toneF.Add("DS", "D")
        toneF.Add("E", "DS")
        toneF.Add("F", "E")
        toneF.Add("FS", "F")
        toneF.Add("G", "FS")
        toneF.Add("GS", "G")
        toneF.Add("A", "GS")
        toneF.Add("AS", "A")
        toneF.Add("B", "AS")
    End Sub

    Private Sub ClearBtn_Click(sender As Object, e As EventArgs) Handles ClearBtn.Click
        ' Clearing the name stops the next Save from offering the old file as its default.
        mmlFileName = ""
        MMLText.Clear()
    End Sub

    Private Sub LoadBtn_Click(sender As Object, e As EventArgs) Handles LoadBtn.Click
        Dim ofd As OpenFileDialog = New OpenFileDialog
        '何のファイルを開くかを指定します
        ofd.Filter =
            "MMLファイル(*.mml;*.txt)|*.mml;*.txt|すべてのファイル(*.*)|*.*"
        'デフォルトの選択を指定します
        ofd.FilterIndex = 1
        'タイトルに表示する値を設定します
        ofd.Title = "Load MML"
        '[↓]などの初期パスが何故か以前選択したフォルダになる。
        ofd.RestoreDirectory = True
        'ダイアログを表示する
        If ofd.ShowDialog() = DialogResult.OK Then
            mmlFileName = ofd.FileName
            '読み込むファイル名を表示することが可能
            Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
            ' The file is read as Shift_JIS, the same encoding SaveBtn writes, so katakana note
            ' names survive a round trip.
            MMLText.Text = System.IO.File.ReadAllText(ofd.FileName, sjis)
        End If
    End Sub

    Private Sub SaveBtn_Click(sender As Object, e As EventArgs) Handles SaveBtn.Click
        Dim sfd As SaveFileDialog = New SaveFileDialog
        '[ファイルの種類]に表示される選択肢を指定する
        '指定しないとすべてのファイルが表示される
        sfd.Filter =
            "MMLファイル(*.mml)|*.mml"
        'タイトルを設定する
        sfd.Title = "Save MML"
        'デフォルトファイル名を表示
        sfd.FileName = mmlFileName
        'ダイアログを表示する前に必要なプロパティを設定
        sfd.CheckPathExists = True
        'ファイル名が存在しないときの動作
        sfd.CheckFileExists = False
        sfd.FilterIndex = 1
        '[↓]などの初期パスが何故か以前選択したフォルダになる。
        sfd.RestoreDirectory = False

        'ダイアログを表示する
        If sfd.ShowDialog() = DialogResult.OK Then
            '選択したファイル名を表示する
            mmlFileName = sfd.FileName
            'mmlを保管するファイルを表示
            Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
            ' Passing False overwrites an existing file instead of appending to it. WriteLine adds
            ' one line break after the text.
            Dim sw As New StreamWriter(mmlFileName, False, sjis)
            '書き込む
            sw.WriteLine(MMLText.Text)
            '閉じる
            sw.Close()
        End If

    End Sub

    Private Sub MakeToneData_Click(sender As Object, e As EventArgs) Handles MakeToneData.Click
        ' Writes only the array declaration. MakeToneSketch builds the same array and adds a
        ' sketch around it.
        ToneText.Text = makeTone(MMLText.Text)
    End Sub

    Private Sub MakeToneSketch_Click(sender As Object, e As EventArgs) Handles MakeToneSketch.Click
        Dim ret As String
        ret = makeTone(MMLText.Text)
        ' The generated sketch drives pin 8. internalChime1 walks melody until it reaches the
        ' {0,0} entry that makeTone always writes. An entry with frequency 0 (a rest) turns the
        ' tone off; any other entry plays its frequency. Either way the sketch then waits for the
        ' entry's length in milliseconds. setup plays the melody once, and loop is empty, so the
        ' melody does not repeat.
        Dim hd As String = "#define SPK_PIN 8" + vbCrLf
        Dim bk As String = vbCrLf + vbCrLf + "//チャイム演奏" + vbCrLf
        bk += "void internalChime1()" + vbCrLf
        bk += "{" + vbCrLf
        bk += "    int i ;" + vbCrLf
        bk += "    for (i=0;melody[i][0] != 0 || melody[i][1] != 0;i++) {" + vbCrLf
        bk += "      if (melody[i][0] == 0) {" + vbCrLf
        bk += "        noTone(SPK_PIN);" + vbCrLf
        bk += "      } else {" + vbCrLf
        bk += "        tone(SPK_PIN, melody[i][0]);" + vbCrLf
        bk += "      }" + vbCrLf
        bk += "      delay(melody[i][1]);" + vbCrLf
        bk += "    }" + vbCrLf
        bk += "    noTone(SPK_PIN);" + vbCrLf
        bk += "}" + vbCrLf + vbCrLf
        bk += "void setup() {" + vbCrLf
        bk += "  // 入出力ピン設定" + vbCrLf
        bk += "  pinMode(SPK_PIN, OUTPUT);" + vbCrLf
        bk += "  internalChime1( ) ;" + vbCrLf
        bk += "}" + vbCrLf + vbCrLf
        bk += "void loop() {" + vbCrLf
        bk += "}" + vbCrLf
        ToneText.Text = hd + ret + bk
    End Sub

    Private Sub SaveTone_Click(sender As Object, e As EventArgs) Handles SaveTone.Click
        Dim sfd As SaveFileDialog = New SaveFileDialog
        '[ファイルの種類]に表示される選択肢を指定する
        '指定しないとすべてのファイルが表示される
        sfd.Filter =
            "Toneテキスト(*.txt)|*.txt"
        'タイトルを設定する
        sfd.Title = "Save Toneテキスト"
        'デフォルトファイル名を表示
        sfd.FileName = "tone.txt"
        'ダイアログを表示する前に必要なプロパティを設定
        sfd.CheckPathExists = True
        'ファイル名が存在しないときの動作
        sfd.CheckFileExists = False
        sfd.FilterIndex = 1
        '[↓]などの初期パスが何故か以前選択したフォルダになる。
        sfd.RestoreDirectory = False

        'ダイアログを表示する
        If sfd.ShowDialog() = DialogResult.OK Then
            '選択したファイル名を表示する
            mmlFileName = sfd.FileName
            Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
            ' This uses the same Shift_JIS encoding as MML files. mmlFileName now holds the tone
            ' file's path, so the next MML Save offers this name.
            Dim sw As New StreamWriter(mmlFileName, False, sjis)
            '書き込む
            sw.WriteLine(ToneText.Text)
            '閉じる
            sw.Close()
        End If
    End Sub

    ''' <summary>
    ''' Parses the MML in a single pass, one character at a time, keeping current tempo, octave,
    ''' default length and key signature as it goes. Notes and rests become ToneData entries,
    ''' collected in mData. A second loop then writes those entries as the text of a C array that
    ''' ends in {0,0}.
    ''' </summary>
    Private Function makeTone(ByVal mmlText As String) As String
        Dim i As Integer
        Dim vl As String = ""

        ' Japanese solfège syllables, in full-width and half-width katakana, become letter names.
        ' "#" and "♭" become the MML sharp and flat signs. Only after these replacements does
        ' ToUpper run, so lowercase MML is also accepted.
        mmlText = mmlText.Replace("ド", "C")
        mmlText = mmlText.Replace("ﾄﾞ", "C")
        mmlText = mmlText.Replace("レ", "D")
        mmlText = mmlText.Replace("ﾚ", "D")
        mmlText = mmlText.Replace("ミ", "E")
        mmlText = mmlText.Replace("ﾐ", "E")
        mmlText = mmlText.Replace("ファ", "F")
        mmlText = mmlText.Replace("ﾌｧ", "F")
        mmlText = mmlText.Replace("ソ", "G")
        mmlText = mmlText.Replace("ｿ", "G")
        mmlText = mmlText.Replace("ラ", "A")
        mmlText = mmlText.Replace("ﾗ", "A")
        mmlText = mmlText.Replace("シ", "B")
        mmlText = mmlText.Replace("ｼ", "B")
        mmlText = mmlText.Replace("#", "+")
        mmlText = mmlText.Replace("♭", "-")

        mmlText = mmlText.ToUpper()

        Dim mtmp As String
        Dim ttmp As String
        ' These defaults apply until T, O or L change them: tempo 120, octave 4 and a default
        ' length of 4.
        Dim tempo As Integer = 120
        Dim oct As Integer = 4
        Dim noteOct As Integer
        Dim len0 As Integer = 4
        Dim len1 As Integer = 4
        Dim fs As String = ""
        ' Key signature for each letter, indexed by its position in "CDEFGAB": 1 is natural, 2 is
        ' sharp, 0 is flat. Only the first seven slots are used.
        Dim fsm As Integer() = {1, 1, 1, 1, 1, 1, 1, 1}
        Dim mData As New List(Of ToneData)
        Dim md As ToneData
        ' md is the entry being built. isSet marks it as pending, so it is added to mData at the
        ' next separator or after the loop.
        md.isSet = False
        md.opt = 0
        md.tone = 0
        md.len = 0
        ' Parser state p: 0 means idle; 1 means a note or rest was just read; 6 means that note's
        ' length digits are being read; 2, 3 and 8 mean tempo, default length and octave digits;
        ' 4, 5 and 7 mean key-signature sharp, flat or natural. A "." in state 1 or 6 adds half
        ' the current length, so 500 becomes 750.
        Dim p As Integer = 0

        For i = 0 To mmlText.Length - 1
            mtmp = mmlText.Substring(i, 1)
            ' Each separator or command letter closes the previous token. The pending entry is
            ' flushed and len1 goes back to len0, so a note's own length digits apply only to that
            ' note.
            If mtmp = " " Or mtmp = vbCr Or "<>=TLOABCDEFGR".IndexOf(mtmp) >= 0 Then
                ' After a sign or "=" with no note before it (p 4, 5 or 7), note letters set the
                ' key signature, so p is kept for them until the next separator.
                If "CDEFGAB".IndexOf(mtmp) < 0 Or (p <> 4 And p <> 5 And p <> 7) Then
                    p = 0
                End If
                len1 = len0
                If md.isSet Then
                    mData.Add(md)
                    md.isSet = False
                    md.opt = 0
                    md.tone = 0
                    md.len = 0
                End If
            End If
            '
            If mtmp = "<" Then
                'オクターブ
                If oct > 1 Then
                    oct -= 1
                End If
            ElseIf mtmp = ">" Then
                'オクターブ
                If oct < 7 Then
                    oct += 1
                End If
            ElseIf mtmp = "=" Then
                'ナチュラル
                If p = 0 Then
                    p = 7
                End If
            ElseIf mtmp = "+" Then
                '前の音をシャープ
                If p = 0 Then
                    p = 4
                Else
                    ' A "+" directly after a note shifts the stored pitch name up a semitone. For
                    ' example, "B+" at octave 4 gives "C", and the octave is raised to give key
                    ' "C5". A space before the "+" resets p to 0, so the "+" starts a key
                    ' signature instead.
                    fs = toneS(fs)
                    'オクターブの値を取る
                    noteOct = oct
                    If fs = "C" Then
                        noteOct += 1
                    End If
                    ttmp = fs + Str(noteOct).Trim
                    md.tone = tone(ttmp)
                End If
            ElseIf mtmp = "-" Then
                '前の音をフラット
                If p = 0 Then
                    ' With nothing before it, "-" starts a flat key signature. For example, "-B E"
                    ' marks B and E flat until "=" resets them.
                    p = 5
                Else
                    ' For example, "C-" at octave 4 becomes "B" with octave 3, giving key "B3".
                    fs = toneF(fs)
                    'オクターブの値を取る
                    noteOct = oct
                    If fs = "B" Then
                        noteOct -= 1
                    End If
                    ttmp = fs + Str(noteOct).Trim
                    md.tone = tone(ttmp)
                End If
            ElseIf mtmp = "^" Then
                'スラー
                If p = 1 Or p = 6 Then
                    ' A slur is recorded only on a note or rest entry (p is 1 or 6). The output
                    ' loop later shortens that entry and adds a gap.
                    md.opt = 1
                End If
            ElseIf mtmp = "&" Then
                'タイ
                If p = 1 Or p = 6 Then
                    md.opt = 2
                End If
            ElseIf mtmp = "R" Then
                '休符
                p = 1
                md = New ToneData
                md.tone = 0
                If len1 <> 0 Then
                    ' Length in ms is 1000*4*60 / tempo / length. At tempo 120, a 4 gives 500 and
                    ' an 8 gives 250. The Double result is rounded when it is stored in the
                    ' Integer field.
                    md.len = (1000 * 4 * 60 / tempo / len1)
                Else
                    md.len = (1000 * 4 * 60 / tempo / len0)
                End If
                md.isSet = True
            ElseIf "CDEFGAB".IndexOf(mtmp) >= 0 Then
                noteOct = oct
                If p = 6 Then
                ElseIf p = 0 Then
                    p = 1
                    '音程
                    Dim i0 As Integer = "CDEFGAB".IndexOf(mtmp)
                    ' The key signature is applied before the table lookup. With F marked sharp,
                    ' "F" at octave 4 reads "FS4". With C marked flat, "C" becomes "B" one octave
                    ' lower.
                    If fsm(i0) = 2 Then
                        mtmp = toneS(mtmp)
                        If mtmp = "C" Then
                            noteOct += 1
                        End If
                    ElseIf fsm(i0) = 0 Then
                        mtmp = toneF(mtmp)
                        If mtmp = "B" Then
                            noteOct -= 1
                        End If

                    End If
                    ' fs keeps the final pitch name so that a "+" or "-" after it can shift it
                    ' again.
                    fs = mtmp

                    ttmp = fs + Str(noteOct).Trim

                    md = New ToneData
                    md.tone = tone(ttmp)
                    If len1 <> 0 Then
                        md.len = (1000 * 4 * 60 / tempo / len1)
                    Else
                        md.len = (1000 * 4 * 60 / tempo / len0)
                    End If
                    md.isSet = True
                ElseIf p = 4 Then
                    Dim i0 As Integer = "CDEFGAB".IndexOf(mtmp)
                    fsm(i0) = 2
                ElseIf p = 5 Then
                    Dim i0 As Integer = "CDEFGAB".IndexOf(mtmp)
                    fsm(i0) = 0
                ElseIf p = 7 Then
                    Dim i0 As Integer = "CDEFGAB".IndexOf(mtmp)
                    fsm(i0) = 1
                End If
            ElseIf mtmp = "T" Then
                'テンポ
                p = 2
                ' Tempo is cleared so that following digits build it up: "T150" gives 1, then 15,
                ' then 150.
                tempo = 0
            ElseIf mtmp = "L" Then
                'デフォルト音長
                p = 3
                ' The default length is built the same way, so "L8" sets len0 to 8. The new value
                ' takes effect at the next separator, through len1 = len0.
                len0 = 0
            ElseIf mtmp = "O" Then
                'オクターブ
                p = 8
            ElseIf mtmp = "." And (p = 1 Or p = 6) Then
                ' 付点
                md.len = md.len + (md.len / 2)
            ElseIf "0123456789".IndexOf(mtmp) >= 0 Then
                ' The first digit after a note or rest switches to p 6, and later digits extend
                ' the number. At tempo 120, "C16" first gives 2000 ms for the 1, then 125 ms for
                ' 16.
                If p = 1 Then
                    p = 6
                    len1 = "0123456789".IndexOf(mtmp)
                    If len1 = 0 Then
                        ' 無音(廃止)
                    Else
                        md.len = 1000 * 4 * 60 / tempo / len1
                    End If
                ElseIf p = 6 Then
                    len1 = len1 * 10 + "0123456789".IndexOf(mtmp)
                    If len1 = 0 Then
                        ' 無音(廃止)
                    Else
                        md.len = 1000 * 4 * 60 / tempo / len1
                    End If
                ElseIf p = 2 Then
                    'テンポ
                    tempo = (tempo * 10) + "0123456789".IndexOf(mtmp)
                ElseIf p = 3 Then
                    'デフォルト音長
                    len0 = (len0 * 10) + "0123456789".IndexOf(mtmp)
                ElseIf p = 8 Then
                    'オクターブ
                    oct = "01234567".IndexOf(mtmp)
                    ' "01234567" contains no 8 or 9, so those digits give -1 and the octave falls
                    ' back to 4.
                    If oct < 0 Or oct > 8 Then
                        oct = 4
                    End If
                End If
            End If
        Next
        ' The last note has no separator after it, so it is flushed here.
        If md.isSet = True Then
            mData.Add(md)
        End If
        ' This terminator entry, with tone 0 and length 0, is what ends the output loop below.
        md = New ToneData
        md.opt = 0
        md.tone = 0
        md.len = 0
        md.isSet = True
        mData.Add(md)

        ' Each entry is written as "{tone,len}, ", six to a line.
        vl = "static int melody[][2] = {" + vbCrLf
        p = 0
        For i = 0 To mData.Count - 1
            md = mData(i)
            ' The loop stops at the first entry whose tone and length are both 0, which is the
            ' terminator appended above.
            If md.tone = 0 And md.len = 0 And md.isSet Then
                Exit For
            End If
            ' A slurred note is written 50 ms shorter, followed by 50 ms of silence. For example,
            ' {262,500} is written as {262,450},{0,50}.
            If md.opt = 1 Then
                'スラー
                vl += "{" + Str(md.tone).Trim + "," + Str(md.len - 50).Trim + "},{0,50}, "
            ElseIf md.opt = 2 Then
                'タイ
                Dim ml0 As ToneData = mData(i + 1)
                ' A tie merges only with an identical following pitch; otherwise the note is written
                ' as it is. Skipping i makes the loop pass over the entry that was merged in.
                If ml0.tone = md.tone Then
                    ' For example, "C4&C8" at tempo 120 gives 500 + 250 = 750 as a single entry.
                    md.len = ml0.len + md.len
                    i += 1
                End If
                ' Clearing opt sends the tied note on to the normal write below.
                md.opt = 0
            End If
            If md.opt = 0 Then
                vl += "{" + Str(md.tone).Trim + "," + Str(md.len).Trim + "}, "
            End If
            ' p is reused here to count the entries on the current output line.
            p += 1
            If p = 6 Then
                vl += vbCrLf
                p = 0
            End If
        Next
        ' The closing {0,0} is the end marker that the sketch's for loop tests for.
        vl += "{0,0} } ;"
        Return vl
    End Function

    ''' <summary>
    ''' One melody entry: tone is the table value (0 for a rest) and len is in milliseconds. isSet
    ''' tells makeTone that the entry still has to be added to the list.
    ''' </summary>
    Public Structure ToneData
        Dim isSet As Boolean
        ''' <summary>
        ''' The "^" and "&amp;" characters set this value only right after a note or rest.
        ''' </summary>
        Dim opt As Integer '0:通常、1:スラー、2:タイ
        Dim tone As Integer
        Dim len As Integer
    End Structure

End Class
