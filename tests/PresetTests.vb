Imports HuntYomiagen

''' <summary>
''' Implementing IDisposable makes xUnit call Dispose after every test in this class.
''' </summary>
Public Class PresetTests
    Implements IDisposable

    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Private Shared Sub SetSliders(pitch As Integer, rate As Integer)
        OnUi(Sub()
                 Find(Of TrackBar)("TrackBarPitch").Value = pitch
                 Find(Of TrackBar)("TrackBarRate").Value = rate
             End Sub)
    End Sub

    Private Function Load(ParamArray lines As String()) As String()
        Dim pat As String = Path.Combine(folder, "load.pat")
        File.WriteAllLines(pat, lines)
        Press("Button2", Choose(pat))
        ' Returns pitch value, rate value, pitch label and rate label, in that order.
        Return OnUi(Function() {Find(Of TrackBar)("TrackBarPitch").Value.ToString(), Find(Of TrackBar)("TrackBarRate").Value.ToString(),
                                Find(Of Label)("LabelPitch").Text, Find(Of Label)("LabelRate").Text})
    End Function

    <Fact>
    Public Sub SaveWritesPitchAndRateUnderTheirDefaultName()
        SetSliders(20, -3)
        Dim pat As String = Path.Combine(folder, "mine.pat")
        ' The save dialog proposes a name built from the sliders as P, pitch, _T, rate: pitch 20
        ' and rate -3 give P20_T-3.pat.
        Dim said = Press("Button1", Choose(pat), Reply("OK"))
        Assert.Equal({"P20_T-3.pat", "設定を保存しました。"}, said)
        Assert.Equal({"pitch=20", "rate=-3"}, File.ReadAllLines(pat))
        ' Saving also creates a setting folder beside the program.
        Assert.True(Directory.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "setting")))
    End Sub

    <Fact>
    Public Sub LoadSetsTheSlidersAndLabels()
        Assert.Equal({"15", "4", "ピッチ: 15%", "テンポ: 4"}, Load("pitch=15", "rate=4"))
    End Sub

    <Fact>
    Public Sub LoadClampsIgnoresCaseAndSkipsMalformedLines()
        ' PITCH = 80 is read despite case and spaces and clamped to 50, Rate=-12 clamps to -10,
        ' and the four lines after have extra parts, no value or no integer, so they change
        ' nothing.
        Assert.Equal({"50", "-10", "ピッチ: 50%", "テンポ: -10"},
                     Load("PITCH = 80", "Rate=-12", "rate=3=4", "rate", "rate=1.5", "pitch=abc"))
    End Sub

    ' Each test leaves the sliders at 0 for the next, even when it fails.
    Public Sub Dispose() Implements IDisposable.Dispose
        SetSliders(0, 0)
    End Sub

End Class
