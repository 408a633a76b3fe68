Imports System.IO
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job runs on a shown MainForm through its own button, and its file dialogs stay real.
''' </summary>
Public Class MainFormTests

    ''' <summary>
    ''' The expected table is Head, then the entries, then Tail, so each test compares the whole
    ''' text; Head ends with CRLF so the first entry starts on a new line, and Tail closes the table
    ''' with a {0,0} entry.
    ''' </summary>
    Private Const Head As String = "static int melody[][2] = {" & vbCrLf
    Private Const Tail As String = "{0,0} } ;"
    ''' <summary>
    ''' The MML and tone files are written and read back in Shift_JIS, so the Japanese text only
    ''' round-trips if the form uses that encoding too.
    ''' </summary>
    Private Shared ReadOnly ShiftJis As Encoding = Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Answers the next file dialog as a user does: types the path into its file-name box, which
    ''' has the focus, and clicks its accept button.
    ''' </summary>
    Private Shared Sub AnswerFileDialog(path As String)
        ' PerformClick on a button that opens a modal dialog does not return until the dialog
        ' closes, so the answer comes from a 100 ms timer whose Tick runs inside the dialog's
        ' message loop.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' Any open form with an AcceptButton counts as the dialog; until one appears, the
                ' tick returns and tries again on the next interval.
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.AcceptButton IsNot Nothing)
                If dialog Is Nothing Then Return
                ' The timer is disposed before answering, so it answers only one dialog and never
                ' types into a later one.
                timer.Dispose()
                ' This assumes the file-name box is the dialog's ActiveControl when it opens.
                dialog.ActiveControl.Text = path
                CType(dialog.AcceptButton, Button).PerformClick()
            End Sub
        ' The timer must start before the button is clicked, because the click blocks until the
        ' dialog is answered.
        timer.Start()
    End Sub

    ''' <summary>
    ''' A new GUID name keeps each test's file apart from every other run.
    ''' </summary>
    Private Shared Function FreshPath(extension As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & extension)
    End Function

    <Fact>
    Public Sub MakeToneData_WritesMelodyTable()
        Using form As New MainForm()
            form.Show()
            ' At T120 a quarter note lasts 60000/120 = 500 ms; C and D become 262 and 294 Hz.
            form.MMLText.Text = "T120 C D"
            form.MakeToneData.PerformClick()
            Assert.Equal(Head & "{262,500}, {294,500}, " & Tail, form.ToneText.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MakeToneSketch_WritesTableBeforeChimeSetupAndLoop()
        Using form As New MainForm()
            form.Show()
            form.MMLText.Text = "C"
            form.MakeToneSketch.PerformClick()
            Dim sketch As String = form.ToneText.Text
            ' The pin define must come before the table, with nothing in between.
            Assert.StartsWith("#define SPK_PIN 8" & vbCrLf & Head & "{262,500}, " & Tail, sketch)
            Assert.Contains("void internalChime1()", sketch)
            Assert.Contains("void setup() {", sketch)
            Assert.Contains("internalChime1( ) ;", sketch)
            Assert.Contains("void loop() {", sketch)
        End Using
    End Sub

    <Fact>
    Public Sub Clear_EmptiesMmlAndForgetsFileName()
        Using form As New MainForm()
            form.Show()
            form.MMLText.Text = "CDE"
            ' The field is set directly so the test can check that Clear resets it.
            form.mmlFileName = "song.mml"
            form.ClearBtn.PerformClick()
            Assert.Equal("", form.MMLText.Text)
            Assert.Equal("", form.mmlFileName)
        End Using
    End Sub

    <Fact>
    Public Sub LoadMml_ReadsShiftJisFile()
        Dim fileName As String = FreshPath(".mml")
        ' The file is written in Shift_JIS, so a load that decoded it any other way would not give
        ' back the kana.
        File.WriteAllText(fileName, "ドレミ", ShiftJis)
        Using form As New MainForm()
            form.Show()
            AnswerFileDialog(fileName)
            form.LoadBtn.PerformClick()
            Assert.Equal("ドレミ", form.MMLText.Text)
            Assert.Equal(fileName, form.mmlFileName)
        End Using
    End Sub

    <Fact>
    Public Sub SaveMml_WritesShiftJisFile()
        Dim fileName As String = FreshPath(".mml")
        Using form As New MainForm()
            form.Show()
            form.MMLText.Text = "ドレミ"
            AnswerFileDialog(fileName)
            form.SaveBtn.PerformClick()
            ' The save adds a trailing newline after the text.
            Assert.Equal("ドレミ" & Environment.NewLine, File.ReadAllText(fileName, ShiftJis))
            Assert.Equal(fileName, form.mmlFileName)
        End Using
    End Sub

    <Fact>
    Public Sub SaveTone_WritesShiftJisFile()
        Dim fileName As String = FreshPath(".txt")
        Using form As New MainForm()
            form.Show()
            form.MMLText.Text = "C"
            form.MakeToneSketch.PerformClick()
            AnswerFileDialog(fileName)
            form.SaveTone.PerformClick()
            Assert.Contains("//チャイム演奏", form.ToneText.Text)
            Assert.Equal(form.ToneText.Text & Environment.NewLine, File.ReadAllText(fileName, ShiftJis))
        End Using
    End Sub

    ''' <summary>
    ''' In these cases, T60 makes a quarter 1000 ms and R a 0 Hz rest; C16 is 500*4/16 = 125; a dot
    ''' adds half (750); ^ splits 500 into 450 plus a 50 ms rest; &amp; ties two notes (1000); O9
    ''' gives the same A as O4 (440); a seventh entry starts a new line; kana note names and
    ''' lowercase letters also work.
    ''' </summary>
    <Theory>
    <InlineData("C+ C# D- D♭", "{277,500}, {277,500}, {277,500}, {277,500}, ")>
    <InlineData("B+ C-", "{523,500}, {247,500}, ")>
    <InlineData("T60 R C", "{0,1000}, {262,1000}, ")>
    <InlineData("T120 C16", "{262,125}, ")>
    <InlineData("T120 L8 C D", "{262,250}, {294,250}, ")>
    <InlineData("L16 C", "{262,125}, ")>
    <InlineData("A O4 A O5 C O9 A", "{440,500}, {440,500}, {523,500}, {440,500}, ")>
    <InlineData("C&C", "{262,1000}, ")>
    <InlineData("C&D C&", "{262,500}, {294,500}, {262,500}, ")>
    <InlineData("+F F =F F", "{370,500}, {349,500}, ")>
    <InlineData("C. C4.", "{262,750}, {262,750}, ")>
    <InlineData("C^", "{262,450},{0,50}, ")>
    <InlineData("C C C C C C C", "{262,500}, {262,500}, {262,500}, {262,500}, {262,500}, {262,500}, " & vbCrLf & "{262,500}, ")>
    <InlineData("ドﾚミ fｿ", "{262,500}, {294,500}, {330,500}, {349,500}, {392,500}, ")>
    Public Sub MakeToneData_FollowsMmlRules(mml As String, entries As String)
        ' Each case builds its table on a new form, so no tempo, length or octave carries over
        ' from an earlier case.
        Using form As New MainForm()
            form.Show()
            form.MMLText.Text = mml
            form.MakeToneData.PerformClick()
            Assert.Equal(Head & entries & Tail, form.ToneText.Text)
        End Using
    End Sub
End Class
