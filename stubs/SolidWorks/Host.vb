' Stand-in SOLIDWORKS program, not the real one: started as "SldWorks.exe [/u] AddIn.dll
' [documents]", it does what regasm and SOLIDWORKS do with an add-in's dll, in a plain window
' that shows the active document's component tree and the add-ins' toolbars and menus.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished

Namespace SolidWorks.Interop.sldworks
    ''' <summary>A command, menu item or file type that an add-in added, with its callback.</summary>
    Friend Class Item
        Friend Cookie, Owner, DocType, Kind, ImageIndex As Integer
        Friend Text, Hint, Callback, Enable, Extension As String
    End Class

    ''' <summary>The state of the one running application, shared by every SldWorks object.</summary>
    Friend Module Session
        Friend ReadOnly Docs As New List(Of ModelDoc2)
        Friend Active As ModelDoc2
        Friend ReadOnly Callbacks As New Dictionary(Of Integer, Object)
        Friend ReadOnly SaveAsTypes, OpenTypes, PopupItems, ContextItems As New List(Of Item)
        Friend ReadOnly Groups As New List(Of ICommandGroup)
        Friend ReadOnly Tabs As New List(Of ICommandTab)
        Friend PopupMenus, NewDocuments As Integer
        Friend Menu As ContextMenuStrip
        Friend Event Changed()

        Friend Sub OnChanged()
            RaiseEvent Changed()
        End Sub

        Friend Function Find(name As String) As ModelDoc2
            Return Docs.FirstOrDefault(Function(d) d.Path = name OrElse d.Title = name)
        End Function

        ''' <summary>
        ''' Reads a document file and the components it names; an open file is not read again. A component
        ''' whose file is missing is suppressed, as SOLIDWORKS offers when it can't find a file.
        ''' </summary>
        Friend Function Load(file As String) As ModelDoc2
            file = IO.Path.GetFullPath(file)
            Dim doc = Find(file)
            If doc IsNot Nothing Then Return doc
            doc = New ModelDoc2 With {.Path = file, .Title = IO.Path.GetFileName(file), .DocType = Array.IndexOf({"", ".SLDPRT", ".SLDASM", ".SLDDRW"}, IO.Path.GetExtension(file).ToUpper())}
            Docs.Add(doc)
            ' Document files here are plain text: a "+" line names a component path relative to
            ' this file, and a "key=value" line is a custom property with key and value trimmed.
            ' Real SOLIDWORKS documents are binary files and are not read line by line.
            For Each line In IO.File.ReadAllLines(file)
                If line.StartsWith("+") Then
                    Dim child = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(file), line.Substring(1).Trim()))
                    doc.Components.Add(If(IO.File.Exists(child), Load(child), New ModelDoc2 With {.Path = child, .Title = IO.Path.GetFileName(child), .Suppressed = True}))
                ElseIf line.Contains("=") Then
                    doc.Properties(line.Substring(0, line.IndexOf("=")).Trim()) = line.Substring(line.IndexOf("=") + 1).Trim()
                End If
            Next
            SldWorks.Fire("DocumentLoadNotify2", doc.Title, file)
            Return doc
        End Function

        Friend Function NewDocument(type As Integer) As ModelDoc2
            NewDocuments += 1
            ' One counter numbers parts and assemblies alike, so a new assembly after Part1 is
            ' titled Assem2, and any type other than an assembly is titled Part. Real SOLIDWORKS
            ' counts each document type on its own.
            Dim doc As New ModelDoc2 With {.DocType = type, .Shown = True, .Title = If(type = swDocumentTypes_e.swDocASSEMBLY, "Assem", "Part") & NewDocuments}
            Docs.Add(doc)
            SldWorks.Fire("FileNewNotify2", doc, type, "")
            Activate(doc)
            Return doc
        End Function

        Friend Sub Activate(doc As ModelDoc2)
            Active = doc
            SldWorks.Fire("ActiveDocChangeNotify")
            SldWorks.Fire("ActiveModelDocChangeNotify")
            OnChanged()
        End Sub

        ''' <summary>Closes a document, then the components it loaded that no open document uses.</summary>
        Friend Sub Close(doc As ModelDoc2)
            Docs.Remove(doc)
            doc.RaiseDestroyNotify2()
            For Each component In doc.Components
                If Docs.Contains(component) AndAlso Not component.Shown AndAlso Not Docs.Any(Function(d) d.Components.Contains(component)) Then Close(component)
            Next
            If Active Is doc Then Activate(Docs.LastOrDefault(Function(d) d.Shown))
        End Sub

        Friend Function CallBack(cookie As Integer, name As String, ParamArray args() As Object) As Object
            If String.IsNullOrEmpty(name) Then Return Nothing
            Return CallByName(Callbacks(cookie), name, CallType.Method, args)
        End Function

        Friend Function Enabled(item As Item) As Boolean
            ' Any non-zero return enables the item here. SOLIDWORKS reads the enable method's
            ' value as a state, where 0 and 2 both disable the item and 2 and 3 also show it
            ' selected.
            Return String.IsNullOrEmpty(item.Enable) OrElse CInt(CallBack(item.Cookie, item.Enable)) <> 0
        End Function

        ''' <summary>A menu of the items for the active document's type; a menu break starts a new column.</summary>
        Friend Function BuildMenu(items As IEnumerable(Of Item)) As ContextMenuStrip
            Dim menu As New ContextMenuStrip With {.LayoutStyle = ToolStripLayoutStyle.Flow}
            Dim layout = CType(menu.LayoutSettings, FlowLayoutSettings)
            layout.FlowDirection = FlowDirection.TopDown
            For Each item In items.Where(Function(i) Active IsNot Nothing AndAlso i.DocType = Active.DocType)
                Dim target = item
                If item.Kind = swMenuItemType_e.swMenuItemType_Separator Then
                    menu.Items.Add(New ToolStripSeparator)
                ElseIf item.Kind = swMenuItemType_e.swMenuItemType_MenuBreak Then
                    If menu.Items.Count > 0 Then layout.SetFlowBreak(menu.Items(menu.Items.Count - 1), True)
                Else
                    menu.Items.Add(New ToolStripMenuItem(item.Text, Nothing, Sub() CallBack(target.Cookie, target.Callback)) With {.Enabled = Enabled(item)})
                End If
            Next
            Return menu
        End Function
    End Module
End Namespace

Friend Class MainWindow
    Inherits Form
    Friend ReadOnly App As New SldWorks
    Friend ReadOnly Addins As New List(Of SwAddin)
    Friend ReadOnly Tree As New TreeView With {.Dock = DockStyle.Fill}
    Private ReadOnly menus As New MenuStrip
    Private ReadOnly windowMenu As New ToolStripMenuItem("Window")

    <STAThread>
    Shared Sub Main(args() As String)
        Dim addin = Assembly.LoadFrom(args.First(Function(a) a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase)))
        If args.Contains("/u") Then
            Register(addin, GetType(ComUnregisterFunctionAttribute))
            Return
        End If
        Dim window As New MainWindow
        window.StartAddins(addin)
        For Each file In args.Where(Function(a) a <> "/u" AndAlso Not a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase))
            window.OpenFile(file)
        Next
        Application.Run(window)
    End Sub

    Sub New()
        Text = "SOLIDWORKS (stand-in)"
        Size = New Size(900, 600)
        Dim file As New ToolStripMenuItem("File")
        file.DropDownItems.Add("New part", Nothing, Sub() Session.NewDocument(swDocumentTypes_e.swDocPART))
        file.DropDownItems.Add("New assembly", Nothing, Sub() Session.NewDocument(swDocumentTypes_e.swDocASSEMBLY))
        file.DropDownItems.Add("Open...", Nothing, AddressOf OpenClick)
        file.DropDownItems.Add("Save", Nothing, AddressOf SaveClick)
        file.DropDownItems.Add("Save As...", Nothing, AddressOf SaveAsClick)
        file.DropDownItems.Add("Close", Nothing, Sub() If Session.Active IsNot Nothing Then Session.Close(Session.Active))
        menus.Items.AddRange({file, windowMenu})
        Controls.Add(Tree)
        Controls.Add(menus)
        MainMenuStrip = menus
        AddHandler Tree.MouseUp, Sub(sender, e) If e.Button = MouseButtons.Right Then ShowContextMenu(e.Location)
        AddHandler Session.Changed, AddressOf Redraw
        AddHandler FormClosed, Sub() StopAddins()
        Redraw()
    End Sub

    ''' <summary>Runs the add-in's registration functions, as regasm does.</summary>
    Friend Shared Sub Register(addin As Assembly, kind As Type)
        For Each type In addin.GetTypes()
            For Each method In type.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Where(Function(m) m.IsDefined(kind, False))
                method.Invoke(Nothing, {type})
            Next
        Next
    End Sub

    ''' <summary>Registers the add-in, then loads each add-in class whose keys say to load at start-up.</summary>
    Friend Sub StartAddins(addin As Assembly)
        Register(addin, GetType(ComRegisterFunctionAttribute))
        For Each type In addin.GetTypes().Where(Function(t) GetType(SwAddin).IsAssignableFrom(t))
            Dim id = "{" & type.GUID.ToString() & "}"
            Dim startup = Registry.CurrentUser.OpenSubKey("Software\SOLIDWORKS\AddInsStartup\" & id)
            If Registry.LocalMachine.OpenSubKey("SOFTWARE\SOLIDWORKS\Addins\" & id) IsNot Nothing AndAlso startup IsNot Nothing AndAlso CInt(startup.GetValue(Nothing, 0)) = 1 Then
                Dim instance = CType(Activator.CreateInstance(type), SwAddin)
                instance.ConnectToSW(App, Addins.Count + 1)
                Addins.Add(instance)
            End If
        Next
    End Sub

    Friend Sub StopAddins()
        RemoveHandler Session.Changed, AddressOf Redraw
        For Each addin In Addins
            addin.DisconnectFromSW()
        Next
        Addins.Clear()
        Session.PopupItems.Clear()
        Session.ContextItems.Clear()
    End Sub

    Private Sub Redraw()
        For Each bar In Controls.OfType(Of ToolStrip)().Where(Function(b) b IsNot menus).ToList()
            Controls.Remove(bar)
        Next
        While menus.Items.Count > 2
            menus.Items.RemoveAt(2)
        End While
        For Each group In Session.Groups.Where(Function(g) g.Active)
            Dim bar As New ToolStrip
            Dim menu As New ToolStripMenuItem(group.Title)
            For Each item In group.Items
                Dim target = item
                Dim run As EventHandler = Sub() Session.CallBack(target.Cookie, target.Callback)
                Dim enabled = Session.Enabled(item)
                bar.Items.Add(New ToolStripButton(item.Text, ToolIcon(group, item.ImageIndex), run) With {.Enabled = enabled, .ToolTipText = item.Hint, .TextImageRelation = TextImageRelation.ImageBeforeText})
                menu.DropDownItems.Add(New ToolStripMenuItem(item.Text, Nothing, run) With {.Enabled = enabled})
            Next
            If group.HasToolbar Then Controls.Add(bar)
            If group.HasMenu Then menus.Items.Add(menu)
        Next
        menus.SendToBack()
        Tree.BringToFront()
        windowMenu.DropDownItems.Clear()
        For Each doc In Session.Docs.Where(Function(d) d.Shown)
            Dim target = doc
            windowMenu.DropDownItems.Add(New ToolStripMenuItem(doc.Title, Nothing, Sub() Session.Activate(target)) With {.Checked = doc Is Session.Active})
        Next
        Dim theme As New ToolStripMenuItem("Theme")
        For Each caption In {"Light", "Medium", "Dark"}
            Dim index = theme.DropDownItems.Count
            theme.DropDownItems.Add(caption, Nothing, Sub() SetTheme(index))
        Next
        windowMenu.DropDownItems.Add(theme)
        Tree.Nodes.Clear()
        If Session.Active IsNot Nothing Then
            Tree.Nodes.Add(Node(New Component2 With {.Doc = Session.Active, .Number = 1}))
            Tree.ExpandAll()
        End If
        Text = "SOLIDWORKS (stand-in)" & If(Session.Active Is Nothing, "", " - " & Session.Active.Title)
    End Sub

    Private Shared Function ToolIcon(group As ICommandGroup, index As Integer) As Image
        Dim strip = group.Icons
        If strip Is Nothing OrElse (index + 1) * strip.Height > strip.Width Then Return Nothing
        Return strip.Clone(New Rectangle(index * strip.Height, 0, strip.Height, strip.Height), strip.PixelFormat)
    End Function

    Private Shared Function Node(component As Component2) As TreeNode
        Dim doc = component.Doc
        Dim result As New TreeNode(component.Name2 & "   " & doc.GetPathName())
        For Each p In doc.Properties
            result.Nodes.Add(New TreeNode(p.Key & " = " & p.Value) With {.ForeColor = Color.DimGray})
        Next
        For Each child In CType(component.GetChildren(), Object())
            result.Nodes.Add(Node(child))
        Next
        Return result
    End Function

    Friend Sub ShowContextMenu(at As Point)
        Session.Menu = Session.BuildMenu(Session.ContextItems)
        Session.Menu.Show(Tree, at)
    End Sub

    Friend Sub SetTheme(theme As Integer)
        Tree.BackColor = {Color.White, Color.Silver, Color.DimGray}(theme)
        SldWorks.Fire("InterfaceBrightnessThemeChangeNotify", theme, New Integer() {ColorTranslator.ToWin32(Tree.BackColor)})
    End Sub

    Private Sub OpenClick()
        Dim filter = "SOLIDWORKS (*.SLDPRT;*.SLDASM;*.SLDDRW)|*.SLDPRT;*.SLDASM;*.SLDDRW" & String.Concat(Session.OpenTypes.Select(Function(i) "|" & i.Text & "|*." & i.Extension))
        Using dialog As New OpenFileDialog With {.Filter = filter}
            If dialog.ShowDialog(Me) = DialogResult.OK Then OpenFile(dialog.FileName)
        End Using
    End Sub

    ''' <summary>Opens a document, or hands a file of a type that an add-in added to its callback.</summary>
    Friend Sub OpenFile(file As String)
        Dim added = Session.OpenTypes.FirstOrDefault(Function(i) file.EndsWith("." & i.Extension, StringComparison.OrdinalIgnoreCase))
        If added Is Nothing Then
            App.OpenDoc6(file, 0, 0, "", 0, 0)
        Else
            Session.CallBack(added.Cookie, added.Callback, CallbackName(file))
        End If
    End Sub

    Private Sub SaveClick()
        If Session.Active Is Nothing Then Return
        If Session.Active.GetPathName() = "" Then SaveAsClick() Else Session.Active.Save()
    End Sub

    Private Sub SaveAsClick()
        If Session.Active Is Nothing Then Return
        Dim type = Session.Active.DocType
        Dim native = {"", "SLDPRT", "SLDASM", "SLDDRW"}(type)
        Dim filter = native & " (*." & native & ")|*." & native & String.Concat(Session.SaveAsTypes.Where(Function(i) i.DocType = type).Select(Function(i) "|" & i.Text & "|*." & i.Extension))
        Using dialog As New SaveFileDialog With {.Filter = filter}
            If dialog.ShowDialog(Me) = DialogResult.OK Then SaveAs(dialog.FileName)
        End Using
    End Sub

    ''' <summary>Saves the active document as a file, or hands it to the callback of a type that an add-in added.</summary>
    Friend Sub SaveAs(file As String)
        Dim added = Session.SaveAsTypes.FirstOrDefault(Function(i) i.DocType = Session.Active.DocType AndAlso file.EndsWith("." & i.Extension, StringComparison.OrdinalIgnoreCase))
        If added Is Nothing Then
            Session.Active.Extension.SaveAs(file, 0, 1, Nothing, 0, 0)
        Else
            Session.CallBack(added.Cookie, added.Callback, CallbackName(file))
        End If
    End Sub

    ''' <summary>The form SOLIDWORKS passes a file-type callback: "E:\F\Part1.xxx Part1xxx w".</summary>
    Private Shared Function CallbackName(file As String) As String
        Return file & " " & IO.Path.GetFileNameWithoutExtension(file) & IO.Path.GetExtension(file).TrimStart("."c) & " w"
    End Function
End Class
