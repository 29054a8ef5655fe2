' A Windows form that reads typed text aloud through SAPI, saves it as MP3, saves and loads
' pitch/tempo presets, and batch-converts a text or RTF file into numbered MP3 clips. The tempo
' slider is passed straight to the voice's Rate, and the pitch slider becomes a percentage in an
' SSML prosody element. Every MP3 is made the same way: speak synchronously into a WAV file, run
' ffmpeg on it, then delete the WAV. Reading, stopping and single saves share spVoice, while the
' batch uses batchVoice on a worker thread. Both COM voices are created on load and released on
' closing.
Imports System
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports SpeechLib
Imports System.IO

Public Class Form1

    ''' <summary>
    ''' Created on load and recreated by ButtonRead if it is Nothing. Its AudioOutputStream must be
    ''' back to Nothing after a save, or reading aloud goes to the file stream instead of the
    ''' speakers.
    ''' </summary>
    Dim spVoice As SpeechLib.SpVoice
    ''' <summary>
    ''' Touched only by SaveVoiceToFile and released on closing.
    ''' </summary>
    Dim batchVoice As SpeechLib.SpVoice
    Dim waveOut As NAudio.Wave.WaveOutEvent
    Dim waveProvider As NAudio.Wave.WaveFileReader

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Both voices exist before any button can use them, so the click handlers do not create
        ' them, apart from ButtonRead's Nothing check.
        spVoice = New SpVoice()
        batchVoice = New SpVoice()

        ' The range -10 to 10 is the full range SAPI accepts for SpVoice.Rate, so the slider value
        ' is used unchanged.
        TrackBarRate.Minimum = -10
        TrackBarRate.Maximum = 10
        TrackBarRate.Value = 0
        LabelRate.Text = "テンポ: 0"

        ' The slider value is written into the prosody pitch as a percent, for example 30 becomes
        ' pitch="+30%".
        TrackBarPitch.Minimum = -50
        TrackBarPitch.Maximum = 50
        TrackBarPitch.Value = 0
        LabelPitch.Text = "ピッチ: 0%"

        ' These handlers also fire when Button2 sets the sliders from a preset file, so the labels
        ' stay in step with loaded values.
        AddHandler TrackBarRate.ValueChanged, Sub()
                                                  LabelRate.Text = $"テンポ: {TrackBarRate.Value}"
                                              End Sub

        AddHandler TrackBarPitch.ValueChanged, Sub()
                                                   LabelPitch.Text = $"ピッチ: {TrackBarPitch.Value}%"
                                               End Sub

    End Sub

    Private Sub ButtonRead_Click(sender As Object, e As EventArgs) Handles ButtonRead.Click
        Try
            Dim text As String = TextBox1.Text

            If String.IsNullOrWhiteSpace(text) Then
                MessageBox.Show("テキストを入力してください")
                Return
            End If

            ' Speaking an empty string with the purge flag cancels any asynchronous speech still
            ' playing. Without it, the new text would queue behind the old.
            spVoice.Speak("", SpeechVoiceSpeakFlags.SVSFPurgeBeforeSpeak)

            ' XML形式に変換
            Dim pitchValue As Integer = TrackBarPitch.Value
            ' A positive value needs an explicit "+", while a negative one already carries its
            ' "-": 20 gives "+20%", and -15 gives "-15%".
            Dim sign As String = If(pitchValue > 0, "+", "")
            Dim xmlStr As String

            ' At zero pitch the text is sent without an SSML wrapper but still escaped, because it
            ' is spoken with SVSFIsXML and a bare "<" or "&" would be taken as markup.
            If pitchValue = 0 Then
                xmlStr = System.Security.SecurityElement.Escape(text)
            Else
                xmlStr = $"<speak version=""1.0"" xmlns=""http://www.w3.org/2001/10/synthesis"" xml:lang=""ja-JP""><prosody pitch=""{sign}{pitchValue}%"" >{System.Security.SecurityElement.Escape(text)}</prosody></speak>"
            End If

            If spVoice Is Nothing Then
                spVoice = New SpVoice()
            End If

            ' Rate is set on every read, so slider moves take effect at the next click.
            spVoice.Rate = TrackBarRate.Value

            ' The async flag returns at once, so the window stays responsive and Button3 can purge
            ' the speech midway.
            spVoice.Speak(xmlStr, SpeechVoiceSpeakFlags.SVSFIsXML Or SpeechVoiceSpeakFlags.SVSFlagsAsync)

        Catch ex As Exception
            MessageBox.Show("読み上げエラー: " & ex.Message)
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Dim text As String = TextBox1.Text
        If String.IsNullOrWhiteSpace(text) Then
            MessageBox.Show("テキストを入力してください")
            Exit Sub
        End If

        Using saveDialog As New SaveFileDialog()
            saveDialog.Filter = "MP3ファイル (*.mp3)|*.mp3"
            saveDialog.Title = "音声ファイルを保存"
            saveDialog.DefaultExt = "mp3"
            saveDialog.FileName = "output.mp3"

            If saveDialog.ShowDialog() = DialogResult.OK Then
                Dim mp3Path As String = saveDialog.FileName
                ' The WAV goes beside the chosen MP3 under the same name, so "voice.mp3" renders
                ' to "voice.wav" first.
                Dim wavPath As String = System.IO.Path.ChangeExtension(mp3Path, "wav")

                Call onseisave(wavPath, mp3Path, text)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Runs on the window's thread and blocks it until both speech rendering and ffmpeg are done.
    ''' </summary>
    Private Sub onseisave(wavPath As String, mp3Path As String, text As String)

        Try

            Dim pitchValue As Integer = TrackBarPitch.Value
            Dim sign As String = If(pitchValue > 0, "+", "")
            Dim xmlStr As String

            If pitchValue = 0 Then
                xmlStr = System.Security.SecurityElement.Escape(text)
            Else
                ' A 100 ms break before the pitched speech is added only when pitch is non-zero.
                Dim breakMs As Integer = 100
                xmlStr = $"<speak version=""1.0"" xmlns=""http://www.w3.org/2001/10/synthesis"" xml:lang=""ja-JP""><break time=""{breakMs}ms""/><prosody pitch=""{sign}{pitchValue}%"" >{System.Security.SecurityElement.Escape(text)}</prosody></speak>"
            End If

            spVoice.Rate = TrackBarRate.Value
            ' Order matters: open the file, point the voice at it, then speak without the async
            ' flag so the WAV is fully written before the stream is closed and released, and
            ' before ffmpeg is run on it.
            Dim spFileStream As SpFileStream = New SpFileStream()

            spFileStream.Open(wavPath, SpeechStreamFileMode.SSFMCreateForWrite, False)
            spVoice.AudioOutputStream = spFileStream
            spVoice.Speak(xmlStr, SpeechVoiceSpeakFlags.SVSFIsXML)
            spFileStream.Close()
            If Marshal.IsComObject(spFileStream) Then Marshal.ReleaseComObject(spFileStream)
            spFileStream = Nothing

            Dim ffmpegPath As String = "ffmpeg"
            ' -y lets ffmpeg overwrite an existing MP3 without prompting, and the output format
            ' follows the .mp3 extension. The paths are quoted so spaces survive.
            Dim args As String = $"-y -i ""{wavPath}"" ""{mp3Path}"""

            ' With UseShellExecute off, "ffmpeg" is looked up on the PATH. If it is not found,
            ' Process.Start throws and the catch shows the error.
            Dim psi As New ProcessStartInfo(ffmpegPath, args) With {
                .CreateNoWindow = True,
                .UseShellExecute = False,
                .RedirectStandardOutput = True,
                .RedirectStandardError = True
            }

            Using proc As Process = Process.Start(psi)
                ' The redirected output is read as it comes, so ffmpeg never blocks on a full pipe.
                ' Waiting for ffmpeg to exit ensures the conversion is finished before the WAV is
                ' deleted.
                proc.BeginOutputReadLine()
                proc.BeginErrorReadLine()
                proc.WaitForExit()
                ' A non-zero exit skips the WAV deletion below, so the WAV is left on disk.
                If proc.ExitCode <> 0 Then Throw New Exception($"ffmpeg の変換に失敗しました（終了コード {proc.ExitCode}）")
            End Using

            If File.Exists(wavPath) Then
                File.Delete(wavPath)
            End If

            ' Routes later reads back to the default audio output.
            spVoice.AudioOutputStream = Nothing

            MessageBox.Show("保存しました: " & mp3Path)
        Catch ex As Exception
            MessageBox.Show("保存エラー: " & ex.Message)
            ' A failure can happen after the stream was attached, so output is reset here too.
            If spVoice IsNot Nothing Then spVoice.AudioOutputStream = Nothing
        End Try

    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' The base handler runs first, and then each voice's COM reference is released and the
        ' field cleared.
        MyBase.OnFormClosing(e)

        If spVoice IsNot Nothing Then
            If Marshal.IsComObject(spVoice) Then Marshal.ReleaseComObject(spVoice)
            spVoice = Nothing
        End If
        If batchVoice IsNot Nothing Then
            If Marshal.IsComObject(batchVoice) Then Marshal.ReleaseComObject(batchVoice)
            batchVoice = Nothing
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Purges only spVoice. A running batch clip is left alone.
        spVoice.Speak("", SpeechVoiceSpeakFlags.SVSFPurgeBeforeSpeak)
    End Sub

    ''' <summary>
    ''' Presets go to a "setting" folder beside the executable, created if missing. Pitch 20 and
    ''' tempo -3 give the default name "P20_T-3.pat" and the lines "pitch=20" and "rate=-3".
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Try
            Dim setdir As String = AppDomain.CurrentDomain.BaseDirectory
            Dim settingDir As String = System.IO.Path.Combine(setdir, "setting")

            If Not System.IO.Directory.Exists(settingDir) Then
                System.IO.Directory.CreateDirectory(settingDir)
            End If

            Dim defaultFileName As String = $"P{TrackBarPitch.Value}_T{TrackBarRate.Value}.pat"

            Using sfd As New SaveFileDialog()
                sfd.Filter = "設定ファイル (*.pat)|*.pat"
                sfd.Title = "設定ファイルを保存"
                sfd.InitialDirectory = settingDir
                sfd.DefaultExt = "pat"
                sfd.FileName = defaultFileName

                If sfd.ShowDialog() = DialogResult.OK Then
                    Dim settingLines As New List(Of String) From {
                    $"pitch={TrackBarPitch.Value}",
                    $"rate={TrackBarRate.Value}"
                }
                    File.WriteAllLines(sfd.FileName, settingLines)
                    MessageBox.Show("設定を保存しました。")
                End If
            End Using

        Catch ex As Exception
            MessageBox.Show("保存エラー: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the format Button1 writes. A line must split into exactly two parts on "=", keys are
    ''' trimmed and compared case-insensitively, and lines with unknown keys or non-integer values
    ''' are skipped.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Try
            Dim setdir As String = AppDomain.CurrentDomain.BaseDirectory
            Dim settingDir As String = System.IO.Path.Combine(setdir, "setting")

            If Not System.IO.Directory.Exists(settingDir) Then
                System.IO.Directory.CreateDirectory(settingDir)
            End If

            Using ofd As New OpenFileDialog()
                ofd.Filter = "設定ファイル (*.pat)|*.pat"
                ofd.Title = "設定ファイルを読み込む"
                ofd.InitialDirectory = settingDir

                If ofd.ShowDialog() = DialogResult.OK Then
                    Dim lines As String() = File.ReadAllLines(ofd.FileName)
                    For Each line In lines
                        Dim parts = line.Split("="c)
                        If parts.Length = 2 Then
                            Dim key = parts(0).Trim().ToLower()
                            Dim value = parts(1).Trim()
                            Dim tmpInt As Integer
                            If Integer.TryParse(value, tmpInt) Then
                                Select Case key
                                    Case "pitch"
                                        ' Values are clamped to the slider range, so "pitch=80"
                                        ' sets 50 and "rate=-15" sets -10, where an out-of-range
                                        ' Value would otherwise throw.
                                        TrackBarPitch.Value = Math.Max(TrackBarPitch.Minimum, Math.Min(TrackBarPitch.Maximum, tmpInt))
                                    Case "rate"
                                        TrackBarRate.Value = Math.Max(TrackBarRate.Minimum, Math.Min(TrackBarRate.Maximum, tmpInt))
                                End Select
                            End If
                        End If
                    Next
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("読み込みエラー: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This writes baseFileName.wav, converts it to baseFileName.mp3 and deletes the WAV. An error
    ''' is shown for that file only, and the batch goes on to the next clip. It speaks with its own
    ''' voice, so reading, stopping or saving in the window meanwhile leaves the clip alone.
    ''' </summary>
    Private Sub SaveVoiceToFile(text As String, baseFileName As String, pitchValue As Integer, rateValue As Integer)
        ' The base name has no extension, so "…\0003" yields "0003.mp3" and "0003.wav".
        Dim outputMp3 As String = $"{baseFileName}.mp3"
        Dim outputWav As String = $"{baseFileName}.wav"

        Try

            Dim sign As String = If(pitchValue > 0, "+", "")
            Dim xmlStr As String

            If pitchValue = 0 Then
                xmlStr = System.Security.SecurityElement.Escape(text)
            Else
                xmlStr = $"<speak version=""1.0"" xmlns=""http://www.w3.org/2001/10/synthesis"" xml:lang=""ja-JP""><prosody pitch=""{sign}{pitchValue}%"" >{System.Security.SecurityElement.Escape(text)}</prosody></speak>"
            End If

            ' Rate and pitch come in as parameters, because this runs on a worker thread rather
            ' than reading the sliders.
            batchVoice.Rate = rateValue

            Dim spFileStream As SpFileStream = New SpFileStream()
            spFileStream.Open(outputWav, SpeechStreamFileMode.SSFMCreateForWrite, False)
            batchVoice.AudioOutputStream = spFileStream

            ' The string spoken is always this SSML form, with a 100 ms leading break and a
            ' prosody pitch, so a pitch of 0 is sent as pitch="0%".
            xmlStr = $"<speak version=""1.0"" xmlns=""http://www.w3.org/2001/10/synthesis"" xml:lang=""ja-JP""><break time=""100ms""/><prosody pitch=""{sign}{pitchValue}%"" >{System.Security.SecurityElement.Escape(text)}</prosody></speak>"

            ' Without the async flag this blocks the worker thread until the whole clip is in the
            ' WAV.
            batchVoice.Speak(xmlStr, SpeechVoiceSpeakFlags.SVSFIsXML)

            spFileStream.Close()
            If Marshal.IsComObject(spFileStream) Then Marshal.ReleaseComObject(spFileStream)
            spFileStream = Nothing

            Dim ffmpegPath As String = "ffmpeg"
            Dim args As String = $"-y -i ""{outputWav}"" ""{outputMp3}"""

            Dim psi As New ProcessStartInfo(ffmpegPath, args) With {
                .CreateNoWindow = True,
                .UseShellExecute = False,
                .RedirectStandardOutput = True,
                .RedirectStandardError = True
            }

            Using proc As Process = Process.Start(psi)
                proc.BeginOutputReadLine()
                proc.BeginErrorReadLine()
                proc.WaitForExit()
                If proc.ExitCode <> 0 Then Throw New Exception($"ffmpeg の変換に失敗しました（終了コード {proc.ExitCode}）")
            End Using

            If File.Exists(outputWav) Then
                File.Delete(outputWav)
            End If

        Catch ex As Exception
            MessageBox.Show($"保存エラー: {ex.Message} （ファイル: {baseFileName}）")
        Finally
            ' The output stream is reset even after a failure, so the next clip does not write to a
            ' closed stream.
            If batchVoice IsNot Nothing Then
                batchVoice.AudioOutputStream = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each clip is saved inside an awaited Task.Run, so the window thread stays free to repaint
    ''' LabelStatus, and clips are still produced one at a time in file order.
    ''' </summary>
    Private Async Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' The button stays disabled for the whole run, so two batches never share batchVoice at once.
        Button4.Enabled = False
        LabelStatus.Text = "処理を開始します..."

        Dim selectedFile As String
        Using openDialog As New OpenFileDialog() With {
            .Filter = "テキストファイルとikrファイル (*.txt;*.ikr)|*.txt;*.ikr",
            .Title = "テキストまたはIKRファイルを選択"
        }
            If openDialog.ShowDialog() = DialogResult.OK Then
                selectedFile = openDialog.FileName
            Else
                Button4.Enabled = True
                LabelStatus.Text = "処理が中断されました。"
                Return
            End If
        End Using

        ' The numbered MP3s are written into the same folder as the source file.
        Dim outputDir As String = Path.GetDirectoryName(selectedFile)
        Dim allTextContent As String = ""

        Try
            ' An .ikr file is loaded as rich text, and only its plain text is kept. Any other file
            ' is read as plain text.
            If selectedFile.EndsWith(".ikr", StringComparison.OrdinalIgnoreCase) Then
                Using rtb As New RichTextBox()
                    rtb.LoadFile(selectedFile, RichTextBoxStreamType.RichText)
                    allTextContent = rtb.Text
                End Using
            Else
                allTextContent = File.ReadAllText(selectedFile)
            End If
        Catch ex As Exception
            MessageBox.Show($"ファイルの読み込みエラー: {ex.Message}")
            Button4.Enabled = True
            LabelStatus.Text = "処理が中断されました。"
            Return
        End Try

        Dim fileCount As Integer = 1
        ' CRLF is listed first so that a Windows line break counts as one break rather than CR and
        ' LF giving an extra empty line.
        Dim lines As String() = allTextContent.Split({vbCrLf, vbCr, vbLf}, StringSplitOptions.None)
        Dim currentFileContent As New System.Text.StringBuilder

        ' Only 0001.mp3 is checked. Yes keeps numbering at 1 and overwrites. No continues after
        ' the highest all-numeric MP3 name, so 0001, 0002 and 0007 start the batch at 0008, and
        ' names like "intro" are ignored. Cancel stops.
        Dim firstFilePath As String = Path.Combine(outputDir, "0001.mp3")
        If File.Exists(firstFilePath) Then
            Dim result As DialogResult = MessageBox.Show("ファイル '0001.mp3' が存在します。上書きしますか？", "上書き確認", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If result = DialogResult.No Then
                Dim existingFiles As String() = Directory.GetFiles(outputDir, "*.mp3")
                Dim maxNumber As Integer = 0
                For Each file In existingFiles
                    Dim fileName As String = Path.GetFileNameWithoutExtension(file)
                    Dim num As Integer
                    If Integer.TryParse(fileName, num) AndAlso num > maxNumber Then
                        maxNumber = num
                    End If
                Next
                fileCount = maxNumber + 1
            ElseIf result = DialogResult.Cancel Then
                Button4.Enabled = True
                LabelStatus.Text = "処理が中断されました。"
                Return
            End If
        End If

        ' The sliders are read once, on the window's thread, so every clip of the batch is spoken
        ' with the settings it began with.
        Dim pitchValue As Integer = TrackBarPitch.Value
        Dim rateValue As Integer = TrackBarRate.Value

        ' Consecutive non-blank lines form one clip, and a blank or whitespace-only line ends it.
        ' Runs of blank lines make no empty clips, because the builder is empty after the first.
        For Each line In lines
            If Not String.IsNullOrWhiteSpace(line) Then
                currentFileContent.AppendLine(line)
            ElseIf currentFileContent.Length > 0 Then
                ' The number is zero-padded to four digits, so 7 becomes "0007". Numbers past 9999
                ' simply grow to five digits.
                Dim capturedNumber As String = fileCount.ToString("D4")
                Dim outputBaseName As String = Path.Combine(outputDir, capturedNumber)
                ' Trim drops the newline that AppendLine left after the last line.
                Dim capturedText As String = currentFileContent.ToString.Trim()

                LabelStatus.Text = $"ファイル{capturedNumber}.mp3を保存中..."
                Await Task.Run(Sub() SaveVoiceToFile(capturedText, outputBaseName, pitchValue, rateValue))

                ' SaveVoiceToFile catches its own errors, so the await always completes and a
                ' failed clip's number is still used up.
                fileCount += 1
                currentFileContent.Clear()
            End If

        Next

        ' A last paragraph with no blank line after it is flushed here.
        If currentFileContent.Length > 0 Then
            Dim capturedNumber As String = fileCount.ToString("D4")
            Dim outputBaseName As String = Path.Combine(outputDir, capturedNumber)
            Dim capturedText As String = currentFileContent.ToString.Trim()

            LabelStatus.Text = $"ファイル{capturedNumber}.mp3を保存中..."
            Await Task.Run(Sub() SaveVoiceToFile(capturedText, outputBaseName, pitchValue, rateValue))

        End If

        ' Reached even when some clips failed, since each failure was reported separately.
        LabelStatus.Text = "すべての処理が完了しました。"
        Button4.Enabled = True
    End Sub

    Private Sub LabelStatus_Click(sender As Object, e As EventArgs) Handles LabelStatus.Click

    End Sub
End Class
