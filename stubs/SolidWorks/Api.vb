' Stand-in for the SOLIDWORKS interop assemblies (sldworks, swconst, swpublished) and the SDK's
' SolidWorksTools.dll, which can't be had here: only the types and members that the add-in calls,
' written from its callers. A document is a plain UTF-8 text file: "name=value" lines are its
' custom properties, "+relative path" lines the component files of an assembly.
Imports System.Reflection
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.swconst
    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum
    Public Enum swSelectType_e
        swSelFACES = 2
    End Enum
    Public Enum swMenuItemType_e
        swMenuItemType_Default = 0
        swMenuItemType_Separator = 1
        swMenuItemType_MenuBreak = 2
    End Enum
    Public Enum swCommandTabButtonTextDisplay_e
        swCommandTabButton_NoText = 0
        swCommandTabButton_TextBelow = 1
        swCommandTabButton_TextHorizontal = 2
    End Enum
    Public Enum swDestroyNotifyType_e
        swDestroyNotifyDestroy = 0
        swDestroyNotifyHidden = 1
    End Enum
End Namespace

Namespace SolidWorks.Interop.swpublished
    Public Interface SwAddin
        Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface
End Namespace

Namespace SolidWorksTools
    <AttributeUsage(AttributeTargets.Class)>
    Public Class SwAddinAttribute
        Inherits Attribute
        Public Property Description As String
        Public Property Title As String
        Public Property LoadAtStartup As Boolean
    End Class
End Namespace

Namespace SolidWorksTools.File
    Public Class BitmapHandler
        Implements IDisposable
        Private ReadOnly written As New List(Of String)

        Public Function CreateFileFromResourceBitmap(resourceName As String, assembly As Assembly) As String
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".bmp")
            Using source = assembly.GetManifestResourceStream(resourceName), target = IO.File.Create(path)
                source.CopyTo(target)
            End Using
            written.Add(path)
            Return path
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each path In written
                IO.File.Delete(path)
            Next
        End Sub
    End Class
End Namespace

Namespace SolidWorks.Interop.sldworks
    ' The real events' delegates return an Integer, which a Visual Basic event can't.
    Public Delegate Sub DSldWorksEvents_ActiveDocChangeNotifyEventHandler()
    Public Delegate Sub DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler()
    Public Delegate Sub DSldWorksEvents_DocumentLoadNotify2EventHandler(docTitle As String, docPath As String)
    Public Delegate Sub DSldWorksEvents_FileNewNotify2EventHandler(NewDoc As Object, DocType As Integer, TemplateName As String)
    Public Delegate Sub DSldWorksEvents_FileOpenPostNotifyEventHandler(FileName As String)
    Public Delegate Sub DSldWorksEvents_InterfaceBrightnessThemeChangeNotifyEventHandler(ThemeType As Integer, ByRef Colors As Object)
    Public Delegate Sub DPartDocEvents_DestroyNotify2EventHandler(DestroyType As Integer)
    Public Delegate Sub DAssemblyDocEvents_DestroyNotify2EventHandler(DestroyType As Integer)
    Public Delegate Sub DDrawingDocEvents_DestroyNotify2EventHandler(DestroyType As Integer)
    Public Interface PartDoc
        Event DestroyNotify2 As DPartDocEvents_DestroyNotify2EventHandler
    End Interface
    Public Interface AssemblyDoc
        Event DestroyNotify2 As DAssemblyDocEvents_DestroyNotify2EventHandler
    End Interface
    Public Interface DrawingDoc
        Event DestroyNotify2 As DDrawingDocEvents_DestroyNotify2EventHandler
    End Interface
    Public Class FeatureManager
    End Class
    Public Class ExportPdfData
    End Class

    ''' <summary>
    ''' The application. Every SldWorks object reaches the one running session, so its state lives
    ''' in Session and its events are raised on every SldWorks object.
    ''' </summary>
    <Runtime.InteropServices.ProgId("SldWorks.Application")>
    Public Class SldWorks
        Private Shared ReadOnly all As New List(Of SldWorks)
        Public Event ActiveDocChangeNotify As DSldWorksEvents_ActiveDocChangeNotifyEventHandler
        Public Event ActiveModelDocChangeNotify As DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler
        Public Event DocumentLoadNotify2 As DSldWorksEvents_DocumentLoadNotify2EventHandler
        Public Event FileNewNotify2 As DSldWorksEvents_FileNewNotify2EventHandler
        Public Event FileOpenPostNotify As DSldWorksEvents_FileOpenPostNotifyEventHandler
        Public Event InterfaceBrightnessThemeChangeNotify As DSldWorksEvents_InterfaceBrightnessThemeChangeNotifyEventHandler

        Public Sub New()
            all.Add(Me)
        End Sub

        Friend Shared Sub Fire(name As String, ParamArray args() As Object)
            Dim field = GetType(SldWorks).GetField(name & "Event", BindingFlags.NonPublic Or BindingFlags.Instance)
            For Each app In all.ToArray()
                CType(field.GetValue(app), [Delegate])?.DynamicInvoke(args)
            Next
        End Sub

        Public Function SetAddinCallbackInfo(ModuleHandle As Integer, AddinCallbacks As Object, Cookie As Integer) As Boolean
            Session.Callbacks(Cookie) = AddinCallbacks
            Return True
        End Function

        Public Function AddFileSaveAsItem2(Cookie As Integer, MethodName As String, Description As String, Extension As String, DocumentType As Integer) As Boolean
            Session.SaveAsTypes.Add(New Item With {.Cookie = Cookie, .Callback = MethodName, .Text = Description, .Extension = Extension, .DocType = DocumentType})
            Return True
        End Function

        Public Function RemoveFileSaveAsItem2(Cookie As Integer, MethodName As String, Description As String, Extension As String, DocumentType As Integer) As Boolean
            Return Session.SaveAsTypes.RemoveAll(Function(i) i.Cookie = Cookie AndAlso i.Callback = MethodName AndAlso i.Text = Description AndAlso i.Extension = Extension AndAlso i.DocType = DocumentType) > 0
        End Function

        ''' <summary>
        ''' OptionLabel and OptionMethodName are dropped, so no option is offered with the open
        ''' type, unlike SOLIDWORKS.
        ''' </summary>
        Public Function AddFileOpenItem3(Cookie As Integer, MethodName As String, Description As String, Extension As String, OptionLabel As String, OptionMethodName As String) As Boolean
            Session.OpenTypes.Add(New Item With {.Cookie = Cookie, .Callback = MethodName, .Text = Description, .Extension = Extension})
            Return True
        End Function

        Public Function RemoveFileOpenItem2(Cookie As Integer, MethodName As String, Description As String, Extension As String) As Boolean
            Return Session.OpenTypes.RemoveAll(Function(i) i.Cookie = Cookie AndAlso i.Callback = MethodName AndAlso i.Text = Description AndAlso i.Extension = Extension) > 0
        End Function

        Public Function GetCommandManager(Cookie As Integer) As CommandManager
            Return New CommandManager With {.Cookie = Cookie}
        End Function

        Public Function Frame() As Object
            Return New IFrame
        End Function

        Public Function RegisterThirdPartyPopupMenu() As Integer
            Session.PopupMenus += 1
            Return Session.PopupMenus
        End Function

        Public Function AddItemToThirdPartyPopupMenu2(RegisterId As Integer, DocType As Integer, Item As String, Identifier As Integer, CallbackFunction As String, EnableFunction As String, CustomName As String, HintString As String, BitmapFileName As String, MenuItemTypeOption As Integer) As Boolean
            Session.PopupItems.Add(New Item With {.Owner = RegisterId, .DocType = DocType, .Text = If(Item = "", HintString, Item), .Cookie = Identifier, .Callback = CallbackFunction, .Enable = EnableFunction, .Kind = MenuItemTypeOption})
            Return True
        End Function

        Public Function ShowThirdPartyPopupMenu(RegisterId As Integer, Posx As Integer, Posy As Integer) As Boolean
            Session.Menu = Session.BuildMenu(Session.PopupItems.Where(Function(i) i.Owner = RegisterId))
            Session.Menu.Show(New Point(Posx, Posy))
            Return True
        End Function

        Public ReadOnly Property ActiveDoc As Object
            Get
                Return Session.Active
            End Get
        End Property

        Public Function GetFirstDocument() As Object
            Return Session.Docs.FirstOrDefault()
        End Function

        ''' <summary>
        ''' Type, Options and Configuration are ignored, and the file is read as this stub's text
        ''' format; SOLIDWORKS uses Type to open the file as that kind of document.
        ''' </summary>
        Public Function OpenDoc6(FileName As String, Type As Integer, Options As Integer, Configuration As String, ByRef Errors As Integer, ByRef Warnings As Integer) As ModelDoc2
            If Not IO.File.Exists(FileName) Then
                Errors = 2
                Return Nothing
            End If
            Dim doc = Session.Load(FileName)
            doc.Shown = True
            Fire("FileOpenPostNotify", doc.Path)
            Session.Activate(doc)
            Return doc
        End Function

        Public Function ActivateDoc2(Name As String, Silent As Boolean, ByRef Errors As Integer) As Object
            Dim doc = Session.Find(Name)
            If doc Is Nothing Then
                Errors = 1
            Else
                Session.Activate(doc)
            End If
            Return doc
        End Function

        Public Sub CloseDoc(Name As String)
            Dim doc = Session.Find(Name)
            If doc IsNot Nothing Then Session.Close(doc)
        End Sub
    End Class

    ''' <summary>
    ''' One open document, which is also the PartDoc, AssemblyDoc or DrawingDoc of its type.
    ''' </summary>
    Public Class ModelDoc2
        Implements PartDoc, AssemblyDoc, DrawingDoc
        ''' <summary>
        ''' Any document here casts to PartDoc, AssemblyDoc and DrawingDoc whatever its DocType; in
        ''' SOLIDWORKS a document is only the interface of its own type.
        ''' </summary>
        Private Event PartDestroyNotify2 As DPartDocEvents_DestroyNotify2EventHandler Implements PartDoc.DestroyNotify2
        Private Event AssemblyDestroyNotify2 As DAssemblyDocEvents_DestroyNotify2EventHandler Implements AssemblyDoc.DestroyNotify2
        Private Event DrawingDestroyNotify2 As DDrawingDocEvents_DestroyNotify2EventHandler Implements DrawingDoc.DestroyNotify2
        Friend Path As String = "", Title As String, DocType As Integer, Shown, Suppressed As Boolean
        Friend ReadOnly Properties As New Dictionary(Of String, String)
        Friend ReadOnly Components As New List(Of ModelDoc2)
        Private ReadOnly view As New ModelView

        Public Shadows Function [GetType]() As Integer
            Return DocType
        End Function

        Public Function GetNext() As Object
            Return Session.Docs.ElementAtOrDefault(Session.Docs.IndexOf(Me) + 1)
        End Function

        Public Function GetTitle() As String
            Return Title
        End Function

        Public Function GetPathName() As String
            Return Path
        End Function

        Public ReadOnly Property ConfigurationManager As ConfigurationManager
            Get
                Return New ConfigurationManager With {.Doc = Me}
            End Get
        End Property

        Public ReadOnly Property Extension As ModelDocExtension
            Get
                Return New ModelDocExtension With {.Doc = Me}
            End Get
        End Property

        Public ReadOnly Property FeatureManager As New FeatureManager

        Public ReadOnly Property ActiveView As Object
            Get
                Return view
            End Get
        End Property

        ''' <summary>Writes the document and, like an assembly's save, the components it loaded.</summary>
        Public Sub Save()
            If Path = "" OrElse Suppressed Then Return
            Dim folder = New Uri(IO.Path.GetDirectoryName(Path) & "/")
            Dim lines = Properties.Select(Function(p) p.Key & "=" & p.Value).ToList()
            For Each component In Components
                lines.Add("+" & Uri.UnescapeDataString(folder.MakeRelativeUri(New Uri(component.Path)).ToString()))
            Next
            For Each component In Components.Distinct()
                component.Save()
            Next
            IO.File.WriteAllLines(Path, lines)
        End Sub

        Friend Sub RaiseDestroyNotify2()
            ' All three events are raised for every document, so a handler on any of the three
            ' interfaces sees the destroy notice.
            RaiseEvent PartDestroyNotify2(swDestroyNotifyType_e.swDestroyNotifyDestroy)
            RaiseEvent AssemblyDestroyNotify2(swDestroyNotifyType_e.swDestroyNotifyDestroy)
            RaiseEvent DrawingDestroyNotify2(swDestroyNotifyType_e.swDestroyNotifyDestroy)
        End Sub
    End Class

    Public Class ConfigurationManager
        Friend Doc As ModelDoc2
        Public ReadOnly Property ActiveConfiguration As Configuration
            Get
                Return New Configuration With {.Doc = Doc}
            End Get
        End Property
    End Class

    Public Class Configuration
        Friend Doc As ModelDoc2
        ''' <summary>As in SOLIDWORKS, only an assembly has a root component; a part or drawing gives Nothing.</summary>
        Public Function GetRootComponent3(Resolve As Boolean) As Component2
            If Doc.DocType <> swDocumentTypes_e.swDocASSEMBLY Then Return Nothing
            Return New Component2 With {.Doc = Doc, .Number = 1}
        End Function
    End Class

    Public Class Component2
        Friend Doc As ModelDoc2, Number As Integer

        Public ReadOnly Property Name2 As String
            Get
                Return IO.Path.GetFileNameWithoutExtension(Doc.Title) & "-" & Number
            End Get
        End Property

        Public Function GetPathName() As String
            Return Doc.Path
        End Function

        ''' <summary>Nothing for a suppressed component, as in SOLIDWORKS.</summary>
        Public Function GetModelDoc2() As Object
            Return If(Doc.Suppressed, Nothing, Doc)
        End Function

        Public Function GetChildren() As Object
            Dim children As New List(Of Component2)
            For Each child In Doc.Components
                children.Add(New Component2 With {.Doc = child, .Number = 1 + children.Where(Function(c) c.Doc Is child).Count()})
            Next
            Return children.Cast(Of Object)().ToArray()
        End Function
    End Class

    Public Class ModelDocExtension
        Friend Doc As ModelDoc2

        ''' <summary>
        ''' ConfigName is ignored, so every configuration name reaches the same property set;
        ''' SOLIDWORKS keeps separate properties for each configuration.
        ''' </summary>
        Public Function CustomPropertyManager(ConfigName As String) As CustomPropertyManager
            Return New CustomPropertyManager With {.Doc = Doc}
        End Function

        ''' <summary>
        ''' Version, Options and ExportData are ignored, and the text format is written whatever the
        ''' extension of Name, so a .pdf name gives no PDF; SOLIDWORKS picks the output format from
        ''' the extension.
        ''' </summary>
        Public Function SaveAs(Name As String, Version As Integer, Options As Integer, ExportData As Object, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
            Doc.Path = IO.Path.GetFullPath(Name)
            Doc.Title = IO.Path.GetFileName(Name)
            Doc.Save()
            Session.OnChanged()
            Return True
        End Function

        ''' <summary>Renames the document as it is shown; the file keeps its name.</summary>
        Public Function RenameDocument(NewName As String) As Integer
            Doc.Title = NewName & IO.Path.GetExtension(Doc.Path)
            Session.OnChanged()
            Return 0
        End Function
    End Class

    Public Class CustomPropertyManager
        Friend Doc As ModelDoc2

        ''' <summary>
        ''' UseCached is ignored, ResolvedValOut is the raw value and WasResolved is always False,
        ''' so linked values such as equations are never evaluated as SOLIDWORKS does.
        ''' </summary>
        Public Function Get5(FieldName As String, UseCached As Boolean, ByRef ValOut As String, ByRef ResolvedValOut As String, ByRef WasResolved As Boolean) As Integer
            Dim value As String = ""
            Dim found = Doc.Properties.TryGetValue(FieldName, value)
            ValOut = If(value, "")
            ResolvedValOut = ValOut
            WasResolved = False
            Return If(found, 1, 0)
        End Function

        Public Function Set2(FieldName As String, FieldValue As String) As Integer
            Doc.Properties(FieldName) = FieldValue
            Session.OnChanged()
            Return 0
        End Function

        ''' <summary>
        ''' FieldType is ignored and every value is kept as text; SOLIDWORKS stores the property
        ''' with the given type.
        ''' </summary>
        Public Function Add3(FieldName As String, FieldType As Integer, FieldValue As String, OverwriteExisting As Integer) As Integer
            If OverwriteExisting = 0 AndAlso Doc.Properties.ContainsKey(FieldName) Then Return 1
            Return Set2(FieldName, FieldValue)
        End Function
    End Class

    Public Class ModelView
        Public Property FrameLeft As Integer
        Public Property FrameTop As Integer
        Public Property FrameState As Integer
    End Class

    Public Class IFrame
        Public Function AddMenuPopupIcon2(DocType As Integer, SelectType As Integer, HintString As String, Identifier As Integer, CallbackFunction As String, CallbackUpdateFunction As String, CustomNames As String, BitmapFilePath As String) As Boolean
            Session.ContextItems.Add(New Item With {.DocType = DocType, .Text = HintString, .Cookie = Identifier, .Callback = CallbackFunction, .Enable = CallbackUpdateFunction})
            Return True
        End Function
    End Class

    Public Class ICommandManager
        Friend Cookie As Integer

        ''' <summary>
        ''' ToolTip, Hint and Position are dropped; only the title and IDs are kept.
        ''' </summary>
        Public Function CreateCommandGroup(UserID As Integer, Title As String, ToolTip As String, Hint As String, Position As Integer) As CommandGroup
            Dim group As New CommandGroup With {.Cookie = Cookie, .UserID = UserID, .Title = Title}
            Session.Groups.Add(group)
            Return group
        End Function

        Public Function RemoveCommandGroup(UserID As Integer) As Boolean
            Dim removed = Session.Groups.RemoveAll(Function(g) g.Cookie = Cookie AndAlso g.UserID = UserID)
            Session.OnChanged()
            Return removed > 0
        End Function

        Public Function GetCommandTab(DocumentType As Integer, TabName As String) As CommandTab
            Return Session.Tabs.FirstOrDefault(Function(t) t.DocType = DocumentType AndAlso t.Name = TabName)
        End Function

        Public Function AddCommandTab(DocumentType As Integer, TabName As String) As CommandTab
            Dim tab As New CommandTab With {.DocType = DocumentType, .Name = TabName}
            Session.Tabs.Add(tab)
            Return tab
        End Function
    End Class

    Public Class CommandManager
        Inherits ICommandManager
    End Class

    Public Class ICommandGroup
        Friend Cookie, UserID As Integer, Title As String, Active As Boolean
        Friend ReadOnly Items As New List(Of Item)
        Public LargeIconList, SmallIconList, LargeMainIcon, SmallMainIcon As String
        Public HasToolbar, HasMenu As Boolean

        Public Function AddCommandItem(Name As String, Position As Integer, HintString As String, ToolTip As String, ImageListIndex As Integer, CallbackFunction As String, EnableMethod As String, UserID As Integer) As Integer
            Items.Add(New Item With {.Text = Name, .Hint = ToolTip, .ImageIndex = ImageListIndex, .Cookie = Cookie, .Callback = CallbackFunction, .Enable = EnableMethod})
            Return Items.Count - 1
        End Function

        Public Function CommandID(CommandIndex As Integer) As Integer
            Return If(Active, UserID * 100 + CommandIndex + 1, -1)
        End Function

        Public ReadOnly Property ToolbarId As Integer
            Get
                Return UserID * 100
            End Get
        End Property

        ''' <summary>Shows the group; its icon strip is read now, since the add-in deletes the file.</summary>
        Public Function Activate() As Boolean
            Active = True
            If IO.File.Exists(SmallIconList) Then Icons = New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(SmallIconList)))
            Session.OnChanged()
            Return True
        End Function

        Friend Icons As Bitmap
    End Class

    Public Class CommandGroup
        Inherits ICommandGroup
    End Class

    Public Class ICommandTab
        Friend DocType As Integer, Name As String

        Public Function AddCommandTabBox() As CommandTabBox
            Return New CommandTabBox
        End Function

        ''' <summary>
        ''' Empty body: no separator is added and the box comes back unchanged; SOLIDWORKS inserts a
        ''' separator before the given command.
        ''' </summary>
        Public Function AddSeparator(box As CommandTabBox, CommandID As Integer) As CommandTabBox
            Return box
        End Function
    End Class

    Public Class CommandTab
        Inherits ICommandTab
    End Class

    Public Class CommandTabBox
        ''' <summary>
        ''' Empty body: no buttons are put on the box and True is returned; SOLIDWORKS adds the
        ''' listed commands to the tab box.
        ''' </summary>
        Public Function AddCommands(CommandIDs As Object, TextDisplayStyles As Object) As Boolean
            Return True
        End Function
    End Class
End Namespace
