Imports HuntYomiagen

Public Class VoiceTests

    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    <Fact>
    Public Sub ReadSpeaksInTheBackgroundAndStopEndsIt()
        OnUi(Sub() Find(Of TextBox)("TextBox1").Text = String.Concat(Enumerable.Repeat("あいうえお、かきくけこ。", 20)))
        Press("ButtonRead")
        ' Speaking looks for an espeak-ng process, so reading must start one within five seconds
        ' and Button3 must end it.
        WaitFor(AddressOf Speaking, 5)
        Press("Button3")
        WaitFor(Function() Not Speaking(), 5)
    End Sub

    <Fact>
    Public Sub SaveWritesTheSpeechAsMp3AndDeletesTheWav()
        OnUi(Sub()
                 Find(Of TextBox)("TextBox1").Text = "こんにちは。今日は良い天気です。"
                 Find(Of TrackBar)("TrackBarPitch").Value = 20
             End Sub)
        Dim mp3 As String = Path.Combine(folder, "voice.mp3")
        Dim said = Press("ButtonSave", Choose(mp3), Reply("OK"))
        ' Reset before the assertions so a failure doesn't leave pitch at 20 for later tests.
        OnUi(Sub() Find(Of TrackBar)("TrackBarPitch").Value = 0)
        ' The dialog proposes output.mp3, and the message box reports the chosen path.
        Assert.Equal({"output.mp3", "保存しました: " & mp3}, said)
        Assert.True(New FileInfo(mp3).Length > 1000)
        ' The WAV with the MP3's base name must have been removed.
        Assert.False(File.Exists(Path.ChangeExtension(mp3, "wav")))
    End Sub

    <Fact>
    Public Sub BlankTextIsNeitherReadNorSaved()
        OnUi(Sub() Find(Of TextBox)("TextBox1").Text = "  " & vbCrLf)
        ' Spaces and a line break count as blank, and no espeak-ng process starts.
        Assert.Equal({"テキストを入力してください"}, Press("ButtonRead", Reply("OK")))
        Assert.False(Speaking())
        Assert.Equal({"テキストを入力してください"}, Press("ButtonSave", Reply("OK")))
    End Sub

End Class
