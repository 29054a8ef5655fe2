' Drives the program as a user would: it starts through the program's own Sub Main on a thread of
' its own, presses buttons, and answers the dialogs that open while a button's handler waits.
Imports HuntYomiagen

Module Ui

    Public ReadOnly Main As Form1 = Start(Nothing)

    ' Runs the program's Sub Main on a new thread and returns the window it opens.
    Public Function Start(ByRef program As Thread) As Form1
        program = New Thread(Sub() GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}))
        program.SetApartmentState(ApartmentState.STA)
        program.IsBackground = True
        program.Start()
        Dim form As Form1 = Nothing
        WaitFor(Function()
                    form = Application.OpenForms.OfType(Of Form1).FirstOrDefault(Function(f) f IsNot Main)
                    Return form IsNot Nothing AndAlso form.IsHandleCreated AndAlso form.Visible
                End Function)
        Return form
    End Function

    Public Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim until As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > until Then Throw New TimeoutException()
            Thread.Sleep(50)
        Loop
    End Sub

    ' True while the voice stand-in's espeak-ng is running.
    Public Function Speaking() As Boolean
        Return Process.GetProcessesByName("espeak-ng").Length > 0
    End Function

    Public Function OnUi(Of T)(f As Func(Of T)) As T
        Return DirectCast(Main.Invoke(f), T)
    End Function

    Public Sub OnUi(a As Action)
        Main.Invoke(a)
    End Sub

    Public Function Find(Of T As Control)(name As String) As T
        Return DirectCast(Main.Controls.Find(name, True)(0), T)
    End Function

    ' Clicks the button, then answers each dialog it opens in turn; returns what each dialog said.
    Public Function Press(button As String, ParamArray answers As Func(Of Form, String)()) As List(Of String)
        Dim said As New List(Of String)
        Main.BeginInvoke(New Action(Sub() Find(Of Button)(button).PerformClick()))
        For Each answer In answers
            Dim dialog As Form = Nothing
            WaitFor(Function()
                        dialog = OnUi(Function() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f IsNot Main AndAlso f.Visible))
                        Return dialog IsNot Nothing
                    End Function)
            said.Add(OnUi(Function() answer(dialog)))
            WaitFor(Function() OnUi(Function() Not dialog.Visible))
        Next
        ' Returns once the click itself has been handled on the window's thread.
        OnUi(Sub() Application.DoEvents())
        Return said
    End Function

    ' A message box: the button with this text is clicked, and the message is returned.
    Public Function Reply(buttonText As String) As Func(Of Form, String)
        Return Function(box)
                   Dim message = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                   box.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = buttonText).PerformClick()
                   Return CStr(message)
               End Function
    End Function

    ' A file dialog: the path is typed as the file name and the dialog accepted; returns the name it proposed.
    Public Function Choose(path As String) As Func(Of Form, String)
        Return Function(dialog)
                   Dim name As Control = dialog.ActiveControl
                   Dim proposed As String = name.Text
                   name.Text = path
                   dialog.AcceptButton.PerformClick()
                   Return proposed
               End Function
    End Function

End Module
