Imports HuntYomiagen

Public Class BatchTests

    ''' <summary>
    ''' Each test gets its own empty temp folder, so clip numbering starts fresh.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ' Runs 一括音声化 on the file, answering the overwrite question when there is one, and waits for it to end.
    Private Function Batch(file As String, ParamArray overwrite As String()) As String
        ' The file dialog is answered first, then each given button text on the message boxes that
        ' follow, in order.
        Press("Button4", {Choose(file)}.Concat(overwrite.Select(AddressOf Reply)).ToArray())
        ' Button4 enabled again marks the end of the batch; up to 120 seconds are allowed.
        WaitFor(Function() OnUi(Function() Find(Of Button)("Button4").Enabled), 120)
        Return OnUi(Function() Find(Of Label)("LabelStatus").Text)
    End Function

    Private Function Clips() As String()
        ' Any leftover .wav fails the test, so the intermediate WAVs must be deleted by the end.
        Assert.Empty(Directory.GetFiles(folder, "*.wav"))
        Return Directory.GetFiles(folder, "*.mp3").Select(AddressOf Path.GetFileName).OrderBy(Function(n) n).ToArray()
    End Function

    <Fact>
    Public Sub TextFileBecomesOneMp3AParagraph()
        Dim txt As String = Path.Combine(folder, "story.txt")
        ' CRLF and LF both end a line, and blank or spaces-only lines end a paragraph: the first
        ' two lines form one clip, then one clip each for the last two, three in all.
        File.WriteAllText(txt, "あいうえお" & vbCrLf & "かきくけこ" & vbCrLf & vbCrLf & vbCrLf & "さしすせそ" & vbLf & "   " & vbLf & "たちつてと")
        Assert.Equal("すべての処理が完了しました。", Batch(txt))
        Assert.Equal({"0001.mp3", "0002.mp3", "0003.mp3"}, Clips())
        Assert.All(Clips(), Sub(clip) Assert.True(New FileInfo(Path.Combine(folder, clip)).Length > 1000))
    End Sub

    <Fact>
    Public Sub IkrFileIsReadAsRtf()
        Dim ikr As String = Path.Combine(folder, "story.ikr")
        ' Two text runs split by an empty paragraph yield two clips.
        File.WriteAllText(ikr, "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 \u12354?\u12356?\par\par \u12363?\u12365?\par}")
        Assert.Equal("すべての処理が完了しました。", Batch(ikr))
        Assert.Equal({"0001.mp3", "0002.mp3"}, Clips())
    End Sub

    <Fact>
    Public Sub AnExistingFirstClipIsOverwrittenContinuedOrLeft()
        Dim txt As String = Path.Combine(folder, "one.txt")
        File.WriteAllText(txt, "あいうえお")
        For Each name In {"0001.mp3", "0002.mp3", "0010.mp3", "memo.mp3"}
            File.WriteAllText(Path.Combine(folder, name), "old")
        Next

        Assert.Equal("処理が中断されました。", Batch(txt, "Cancel"))
        Assert.Equal({"0001.mp3", "0002.mp3", "0010.mp3", "memo.mp3"}, Clips())

        Batch(txt, "No")
        ' No numbers the new clip after the highest numbered name, 0010, giving 0011; memo.mp3 is
        ' ignored.
        Assert.Equal({"0001.mp3", "0002.mp3", "0010.mp3", "0011.mp3", "memo.mp3"}, Clips())
        Assert.Equal("old", File.ReadAllText(Path.Combine(folder, "0001.mp3")))

        Batch(txt, "Yes")
        ' Yes restarts at 0001, and the one paragraph replaces only that clip.
        Assert.NotEqual("old", File.ReadAllText(Path.Combine(folder, "0001.mp3")))
        Assert.Equal("old", File.ReadAllText(Path.Combine(folder, "0002.mp3")))
    End Sub

    <Fact>
    Public Sub ABatchKeepsItsSettingsAndVoiceWhileTheWindowIsUsed()
        Dim txt As String = Path.Combine(folder, "same.txt")
        File.WriteAllText(txt, String.Join(vbCrLf & vbCrLf, Enumerable.Repeat("あいうえお、かきくけこ。", 3)))
        OnUi(Sub() Find(Of TextBox)("TextBox1").Text = String.Concat(Enumerable.Repeat("あいうえお、かきくけこ。", 20)))
        Press("Button4", Choose(txt))
        ' The batch is known to be underway once its first clip file appears.
        WaitFor(Function() File.Exists(Path.Combine(folder, "0001.wav")) OrElse File.Exists(Path.Combine(folder, "0001.mp3")))
        Press("ButtonRead")
        OnUi(Sub() Find(Of TrackBar)("TrackBarRate").Value = 10)
        WaitFor(Function() OnUi(Function() Find(Of Button)("Button4").Enabled), 120)
        Dim stillReading As Boolean = Speaking()
        Press("Button3")
        OnUi(Sub() Find(Of TrackBar)("TrackBarRate").Value = 0)

        ' The read plays on the sound device, and every clip is spoken at the rate the batch began with.
        Assert.True(stillReading)
        ' Three identical paragraphs at one rate give equal file sizes; the rate set to 10
        ' mid-batch would make later clips differ.
        Assert.Single(Clips().Select(Function(clip) New FileInfo(Path.Combine(folder, clip)).Length).Distinct())
    End Sub

End Class
