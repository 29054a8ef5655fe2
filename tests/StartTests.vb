Imports HuntYomiagen

Public Class StartTests

    <Fact>
    Public Sub MainWindowOpensWithSlidersAndLabels()
        Assert.Equal("判太よみあげん", OnUi(Function() Main.Text))
        Dim pitch = Find(Of TrackBar)("TrackBarPitch"), rate = Find(Of TrackBar)("TrackBarRate")
        ' Pitch spans -50 to 50 and rate -10 to 10, both starting at 0.
        Assert.Equal({-50, 50, 0}, OnUi(Function() {pitch.Minimum, pitch.Maximum, pitch.Value}))
        Assert.Equal({-10, 10, 0}, OnUi(Function() {rate.Minimum, rate.Maximum, rate.Value}))
        Assert.Equal("ピッチ: 0%", OnUi(Function() Find(Of Label)("LabelPitch").Text))
        Assert.Equal("テンポ: 0", OnUi(Function() Find(Of Label)("LabelRate").Text))
        OnUi(Sub() rate.Value = -3)
        Assert.Equal("テンポ: -3", OnUi(Function() Find(Of Label)("LabelRate").Text))
        ' Reset because every test shares the one window.
        OnUi(Sub() rate.Value = 0)
    End Sub

    <Fact>
    Public Sub ClosingTheWindowReleasesTheVoiceAndEndsTheProgram()
        Dim program As Thread = Nothing
        ' A second instance apart from the shared Main, so closing it leaves other tests their
        ' window.
        Dim window As Form1 = Start(program)
        window.Invoke(New Action(AddressOf window.Close))
        ' Joining within ten seconds shows Sub Main returned once its window closed.
        Assert.True(program.Join(10000))
        Assert.True(window.IsDisposed)
    End Sub

End Class
