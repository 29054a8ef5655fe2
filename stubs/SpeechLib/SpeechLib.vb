' Stand-in for Windows' SAPI speech engine (SpeechLib through COM interop), which no registry serves
' and which cannot run here. It has only the members Form1 calls and hands the speaking to Debian's
' espeak-ng: SSML with SVSFIsXML (-m), the Japanese voice, Rate as the speed, and a WAV file (-w)
' when AudioOutputStream is set, else the default sound device.
Imports System
Imports System.Diagnostics
Imports System.IO
Imports System.Text

Namespace SpeechLib

    <Flags>
    Public Enum SpeechVoiceSpeakFlags
        SVSFDefault = 0
        SVSFlagsAsync = 1
        SVSFPurgeBeforeSpeak = 2
        SVSFIsXML = 8
    End Enum

    Public Enum SpeechStreamFileMode
        SSFMCreateForWrite = 3
    End Enum

    Public Class SpFileStream

        Friend Property FileName As String

        Public Sub Open(FileName As String, FileMode As SpeechStreamFileMode, DoEvents As Boolean)
            File.Create(FileName).Dispose()
            Me.FileName = FileName
        End Sub

        Public Sub Close()
        End Sub

    End Class

    Public Class SpVoice

        Private speaking As Process

        ' -10 to 10, 0 normal, as SAPI takes it.
        Public Property Rate As Integer

        Public Property AudioOutputStream As SpFileStream

        Public Function Speak(Text As String, Optional Flags As SpeechVoiceSpeakFlags = SpeechVoiceSpeakFlags.SVSFDefault) As Integer
            If (Flags And SpeechVoiceSpeakFlags.SVSFPurgeBeforeSpeak) <> 0 AndAlso speaking IsNot Nothing Then
                If Not speaking.HasExited Then speaking.Kill()
                speaking = Nothing
            End If
            If String.IsNullOrEmpty(Text) Then Return 0

            ' espeak-ng's normal speed is 175 words a minute; each Rate step is a tenth of a tripling.
            Dim args As String = $"-v ja -s {CInt(175 * Math.Pow(3, Rate / 10))} --stdin"
            If (Flags And SpeechVoiceSpeakFlags.SVSFIsXML) <> 0 Then args &= " -m"
            If AudioOutputStream IsNot Nothing Then args &= $" -w ""{AudioOutputStream.FileName}"""

            Dim proc As Process = Process.Start(New ProcessStartInfo("espeak-ng", args) With {
                .UseShellExecute = False,
                .RedirectStandardInput = True
            })
            Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(Text)
            proc.StandardInput.BaseStream.Write(bytes, 0, bytes.Length)
            proc.StandardInput.Close()

            If (Flags And SpeechVoiceSpeakFlags.SVSFlagsAsync) <> 0 Then
                speaking = proc
            Else
                proc.WaitForExit()
                proc.Dispose()
            End If
            Return 0
        End Function

    End Class

End Namespace
