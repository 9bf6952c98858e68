''' <summary>Answers the program's modal dialogs in the child process, as a user would.</summary>
Public Module Dialogs
    ''' <summary>
    ''' Each step is given the newest open form on a timer tick and returns True once it has dealt
    ''' with it; then the next step takes over.
    ''' </summary>
    Public Sub Answer(ParamArray steps As Func(Of Form, Boolean)())
        Dim i = 0
        Dim timer As New Timer With {.Interval = 250}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   If i < steps.Length AndAlso Application.OpenForms.Count > 0 AndAlso
                                      steps(i)(Application.OpenForms(Application.OpenForms.Count - 1)) Then i += 1
                                   timer.Start()
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Clicks the button with this text once the form's message loop runs again.</summary>
    Public Function Click(f As Form, text As String) As Boolean
        Dim button = Controls(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = text)
        f.BeginInvoke(Sub() button.PerformClick())
        Return True
    End Function

    Public Function Controls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    ''' <summary>A step that hands a message box's text on and closes it with OK.</summary>
    Public Function ReadMessage(store As Action(Of String)) As Func(Of Form, Boolean)
        Return Function(f)
                   If MessageText(f) Is Nothing Then Return False
                   store(MessageText(f))
                   Return Click(f, "OK")
               End Function
    End Function

    ''' <summary>The text of a message box (Mono draws it from a private field).</summary>
    Public Function MessageText(f As Form) As String
        Return f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)
    End Function
End Module

''' <summary>What the child's test bodies read and set in the program and its registry.</summary>
Public Module Program
    Const Hidden = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static

    ''' <summary>HKLM\Software\Ralrato\name, made when missing.</summary>
    Public Function Product(name As String) As RegistryKey
        Return Registry.LocalMachine.CreateSubKey("Software\Ralrato\" & name)
    End Function

    ''' <summary>Sets a field of the program's WorkingCode module.</summary>
    Public Sub SetField(name As String, value As Object)
        GetType(PelviVan.WorkingCode).GetField(name, Hidden).SetValue(Nothing, value)
    End Sub

    ''' <summary>Calls a member of the program's WorkingCode module.</summary>
    Public Function CallMember(name As String) As Object
        Return GetType(PelviVan.WorkingCode).GetMethod(name, Hidden Or Reflection.BindingFlags.Public).Invoke(Nothing, Nothing)
    End Function

    Public Function LogFile() As String
        Return GetType(PelviVan.WorkingCode).GetField("msLogFileName", Hidden).GetValue(Nothing)
    End Function

    ''' <summary>What the log holds past the given length.</summary>
    Public Function LogFrom(length As Long) As String
        Return IO.File.ReadAllText(LogFile()).Substring(CInt(length))
    End Function

    ''' <summary>Picks a file in an open or save dialog and confirms it.</summary>
    Public Function ChooseFile(f As Form, path As String, button As String) As Boolean
        If Not f.GetType().FullName.Contains("DialogForm") Then Return False
        Controls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
        Return Click(f, button)
    End Function
End Module
