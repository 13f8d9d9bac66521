Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Loads the add-in into the stand-in SOLIDWORKS as its program does, with no document open, and
''' unloads it when the test ends.
''' </summary>
Public MustInherit Class AddinFixture
    Implements IDisposable
    Friend ReadOnly Window As New MainWindow
    Protected Addin As SwAddin
    Protected ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

    Sub New()
        For Each document In Session.Docs.ToList()
            Session.Close(document)
        Next
        Window.Show()
        Window.StartAddins(GetType(SwAddin).Assembly)
        Addin = CType(Window.Addins(0), SwAddin)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Window).ToList()
            form.Dispose()
        Next
        Window.Close()
    End Sub

    ''' <summary>Writes a stand-in document file into the test's folder and returns its path.</summary>
    Protected Function Doc(name As String, ParamArray lines() As String) As String
        Dim file = Path.Combine(Folder, name)
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    Protected Function Open(file As String) As ModelDoc2
        Window.OpenFile(file)
        Return Session.Active
    End Function

    ''' <summary>The one open form of that type; Mono leaves a form closed in its Load in OpenForms.</summary>
    Protected Shared Function Shown(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Single(Function(f) Not f.IsDisposed)
    End Function

    Protected Function Button(text As String) As ToolStripItem
        Return Window.Controls.OfType(Of ToolStrip)().SelectMany(Function(bar) bar.Items.Cast(Of ToolStripItem)()).Single(Function(i) i.Text = text)
    End Function

    Protected Sub Click(text As String)
        Button(text).PerformClick()
    End Sub

    Protected Shared Function Prop(doc As ModelDoc2, name As String) As String
        Dim value As String = Nothing
        doc.Extension.CustomPropertyManager("").Get5(name, False, value, "", False)
        Return value
    End Function

    ''' <summary>
    ''' Runs the action on this thread while a timer reads and closes each message box that it
    ''' shows, and answers a file dialog with the given file. Returns the messages.
    ''' </summary>
    Protected Shared Function Answer(action As Action, Optional file As String = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If form.GetType().Name = "MessageBoxForm" Then
                                           messages.Add(CStr(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)))
                                           form.Close()
                                       ElseIf form.GetType().Name = "DialogForm" Then
                                           form.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                           CType(form.AcceptButton, Button).PerformClick()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return messages
    End Function
End Class
