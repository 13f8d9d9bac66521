' Connects a VB add-in to SolidWorks. COM registration writes the registry keys SolidWorks reads
' to find and auto-load the add-in. ConnectToSW then stores the application, registers a custom
' file save/open type, builds a command group with tabs and pop-up menus, and starts tracking open
' documents. Command items, menus and file types name their callbacks as strings, so those strings
' must match public methods of this class. Each open document gets a DocumentEventHandler stored
' in openDocs, keyed by its ModelDoc2, and DisconnectFromSW undoes these registrations in turn. A
' numbering helper reads and increments a counter row in a database through ADO.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports SolidWorksTools
Imports SolidWorksTools.File
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
<Guid("a3ddcdce-c8a8-47c2-8561-919a24285286"), _
 ComVisible(True), _
 SwAddin(Description:="SwVBAddin1third-party pop-up menus", _
    Title:="SwVBAddin1", _
    LoadAtStartup:=True _
    )> _
Partial Public Class SwAddin
    Implements SolidWorks.Interop.swpublished.SwAddin

#Region "Local Variables"
    ''' <summary>
    ''' Declared WithEvents so application events can be handled; set in ConnectToSW and cleared in
    ''' DisconnectFromSW, after which SwApp returns Nothing.
    ''' </summary>
    Private WithEvents iSwApp As SldWorks
    Dim iCmdMgr As ICommandManager

    Dim addinID As Integer
    ''' <summary>
    ''' Maps each tracked ModelDoc2 to its DocumentEventHandler; it is what stops a second handler
    ''' being attached to the same document.
    ''' </summary>
    Dim openDocs As Hashtable

    Dim SwEventPtr As SldWorks
    Dim ppage As UserPMPage
    ''' <summary>
    ''' Id from RegisterThirdPartyPopupMenu; pop-up items are added under it, and CSCallbackFunction
    ''' shows the menu by it.
    ''' </summary>
    Dim registerID As Integer
    Dim resultCode As Boolean

    Dim model As ModelDoc2
    Dim frame As IFrame

    Dim cmdGroup As ICommandGroup

    Public ReadOnly Property SwApp() As SldWorks
        Get
            Return iSwApp
        End Get
    End Property

    Public ReadOnly Property CmdMgr() As ICommandManager
        Get
            Return iCmdMgr
        End Get
    End Property

    Public ReadOnly Property OpenDocumentsTable() As Hashtable
        Get
            Return openDocs
        End Get
    End Property
#End Region


#Region "SolidWorks Registration"
    <ComRegisterFunctionAttribute()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        Dim thisAddin As SwAddinAttribute = Nothing
        Dim attributes As Object()

        ' Description, Title and LoadAtStartup come from the SwAddin attribute on this class, not
        ' from the type passed in; only the key names use t.GUID.
        attributes = System.Attribute.GetCustomAttributes(GetType(SwAddin), GetType(SwAddinAttribute))
        If attributes.Length > 0 Then
            thisAddin = DirectCast(attributes(0), SwAddinAttribute)
        End If

        ' Machine-wide key named by the class GUID in braces, with a default value of 0 plus the
        ' attribute's description and title.
        Dim addinkey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\SOLIDWORKS\Addins\{" & t.GUID.ToString() & "}")
        addinkey.SetValue(Nothing, 0)
        addinkey.SetValue("Description", thisAddin.Description)
        addinkey.SetValue("Title", thisAddin.Title)
        addinkey.Close()

        ' Per-user startup key whose default value is LoadAtStartup written as a DWord, 1 for True
        ' and 0 for False.
        addinkey = Registry.CurrentUser.CreateSubKey("Software\SOLIDWORKS\AddInsStartup\{" & t.GUID.ToString() & "}")
        addinkey.SetValue(Nothing, thisAddin.LoadAtStartup, RegistryValueKind.DWord)
        addinkey.Close()
    End Sub

    <ComUnregisterFunctionAttribute()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        ' Deletes both keys created by RegisterFunction; DeleteSubKey throws if a key is not
        ' present.
        Registry.LocalMachine.DeleteSubKey("SOFTWARE\SOLIDWORKS\Addins\{" & t.GUID.ToString() & "}")

        Registry.CurrentUser.DeleteSubKey("Software\SOLIDWORKS\AddInsStartup\{" & t.GUID.ToString() & "}")
    End Sub
#End Region


#Region "ISwAddin Implementation"
    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.ConnectToSW

        iSwApp = CType(ThisSW, SldWorks)
        addinID = Cookie
        ' Makes this object the target of string-named callbacks, so the menu, command and
        ' file-type registrations below can invoke methods such as XXX_FileSave by name.
        iSwApp.SetAddinCallbackInfo(0, Me, addinID)

        '声明文件存保回调
        Dim bRet As Boolean

        ' The save-as type applies to parts only; the callback names must match XXX_FileSave and
        ' XXX_FileOpen, and DisconnectFromSW removes the entries with the same strings.
        bRet = iSwApp.AddFileSaveAsItem2(addinID, "XXX_FileSave", "XXX file (*.xxx)", "xxx", swDocumentTypes_e.swDocPART)
        bRet = iSwApp.AddFileOpenItem3(addinID, "XXX_FileOpen", "XXX file (*.xxx)", "xxx", "", "")

        ' The command manager must exist before AddCommandMgr, which builds the group through it.
        iCmdMgr = iSwApp.GetCommandManager(Cookie)
        AddCommandMgr()

        SwEventPtr = iSwApp
        ' openDocs is created before AttachEventHandlers because attaching walks every open
        ' document and records it in this table.
        openDocs = New Hashtable
        AttachEventHandlers()

        AddPMP()
        Return True
    End Function

    Public Function DisconnectFromSW() As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.DisconnectFromSW
        Dim bRet As Boolean
        ' Arguments mirror the Add calls in ConnectToSW so the same entries are removed.
        bRet = iSwApp.RemoveFileSaveAsItem2(addinID, "XXX_FileSave", "XXX file (*.xxx)", "xxx", swDocumentTypes_e.swDocPART)
        bRet = iSwApp.RemoveFileOpenItem2(addinID, "XXX_FileOpen", "XXX file (*.xxx)", "xxx")

        ' These run before iSwApp is cleared, since each of them still uses the application or its
        ' command manager.
        RemoveCommandMgr()
        RemovePMP()
        DetachEventHandlers()

        iSwApp = Nothing

        'The addin _must_ call GC.Collect() here in order to retrieve all managed code pointers 
        GC.Collect()

        Return True
    End Function

#End Region

#Region "SolidWorks文件存保函数"
    ''' <summary>
    ''' Called by SolidWorks through the name registered in ConnectToSW; passing 1 tells
    ''' ParseFilename this is a save.
    ''' </summary>
    Public Sub XXX_FileSave(ByVal sFileName As String)
        ParseFilename(sFileName, 1)
    End Sub

    Public Sub XXX_FileOpen(ByVal sFileName As String)
        ParseFilename(sFileName, 0)
    End Sub

    ''' <summary>
    ''' Cleans the incoming name by dropping its final character and the trailing pattern, then
    ''' cutting back to an earlier '.xxx' occurrence and re-adding the extension. fileOp only picks
    ''' the message text: 1 for save, anything else for open.
    ''' </summary>
    Public Function ParseFilename(ByVal sFileName As String, ByRef fileOp As Integer) As String
        Dim i As Integer
        Dim n As Integer
        Dim Pos As Integer
        Dim StartPos As Integer

        Dim PATTERN As String
        Dim extension As String
        Dim lowerFileName As String
        PATTERN = "xxx"
        extension = "." & PATTERN

        'Remove the last character
        sFileName = Trim(Left(sFileName, Len(sFileName) - 1))

        'Remove the original file extension
        sFileName = Trim(Left(sFileName, Len(sFileName) - Len(PATTERN)))

        'SolidWorks filenames are not case sensitive
        lowerFileName = LCase(sFileName)

        n = 0
        StartPos = 1

        Do
            ' Counts non-overlapping '.xxx' occurrences case-insensitively, left to right; each
            ' hit resumes the search just past itself.
            Pos = InStr(StartPos, lowerFileName, LCase(extension))
            If Pos > 0 Then
                n = n + 1
                StartPos = Pos + Len(extension)
            End If
        Loop Until Pos <= 0

        ' i selects where to cut: the reverse loop stops at the (i+1)-th match counted from the
        ' right.
        i = n \ 2

        lowerFileName = LCase(sFileName)
        ' A start of -1 makes InStrRev search from the end of the string.
        StartPos = -1

        ' Example: 'C:\a.xxx.xxx*' is 'C:\a.xxx.' after the two trims; n = 1 and i = 0, InStrRev
        ' finds position 5, i drops to -1 and StartPos becomes 4, so the result is 'C:\a' & '.xxx'
        ' = 'C:\a.xxx'.
        Do
            Pos = InStrRev(lowerFileName, LCase(extension), StartPos)
            If Pos > 0 Then
                i = i - 1
                StartPos = Pos - 1
            End If
        Loop Until Pos <= 0 Or i < 0

        'Remove the last occurence of the Pattern
        sFileName = Left(sFileName, StartPos) & extension

        If fileOp = 1 Then
            MsgBox("XXX_FileSave = " & sFileName)
        Else
            MsgBox("XXX_FileOpen = " & sFileName)
        End If

        Return sFileName
    End Function
#End Region

#Region "Command Manager"
    ''' <summary>
    ''' CreateCommandGroup and RemoveCommandGroup must both use this id.
    ''' </summary>
    Const mainCmdGroupID As Integer = 1
    ''' <summary>
    ''' User ids of the four command items, in the order they are added.
    ''' </summary>
    Const mainItemID1 As Integer = 0
    Const mainItemID2 As Integer = 1
    Const mainItemID3 As Integer = 2
    Const mainItemID4 As Integer = 3


    Public Sub AddCommandMgr()
        Dim iBmp As New BitmapHandler()
        Dim thisAssembly As System.Reflection.Assembly
        Dim Title As String = "科仪工具集"
        Dim ToolTip As String = "科仪工具集"

        Dim cmdIndex0, cmdIndex1, cmdIndex2, cmdIndex3 As Integer

        ' One command tab is built for each of these three document types.
        Dim docTypes(2) As Integer
        docTypes(0) = swDocumentTypes_e.swDocPART
        docTypes(1) = swDocumentTypes_e.swDocASSEMBLY
        docTypes(2) = swDocumentTypes_e.swDocDRAWING

        Dim ignorePrevious As Boolean

        thisAssembly = System.Reflection.Assembly.GetAssembly(Me.GetType())

        cmdGroup = iCmdMgr.CreateCommandGroup(mainCmdGroupID, Title, ToolTip, "", -1)


        cmdGroup.LargeIconList = iBmp.CreateFileFromResourceBitmap(Join(New String() {"SwVBAddin1", "ToolbarLarge.bmp"}, "."), thisAssembly)

        cmdGroup.SmallIconList = iBmp.CreateFileFromResourceBitmap(Join(New String() {"SwVBAddin1", "ToolbarSmall.bmp"}, "."), thisAssembly)

        cmdGroup.LargeMainIcon = iBmp.CreateFileFromResourceBitmap(Join(New String() {"SwVBAddin1", "MainIconLarge.bmp"}, "."), thisAssembly)

        cmdGroup.SmallMainIcon = iBmp.CreateFileFromResourceBitmap(Join(New String() {"SwVBAddin1", "MainIconSmall.bmp"}, "."), thisAssembly)

        ' Callback and enable names are method names on this class, resolved by string at run
        ' time; only the second item names an enable callback (PMPEnable), and the others pass an
        ' empty string.
        cmdIndex0 = cmdGroup.AddCommandItem("快速保存", -1, "快速保存", "快速保存", 0, "CreateCube", "", mainItemID1)
        cmdIndex1 = cmdGroup.AddCommandItem("文件另存", -1, "文件另存", "文件另存", 1, "ShowPMP", "PMPEnable", mainItemID2)
        cmdIndex2 = cmdGroup.AddCommandItem("文件刷码", -1, "文件刷码", "文件刷码", 2, "BrushYards", "", mainItemID3)
        cmdIndex3 = cmdGroup.AddCommandItem("另存去参", -1, "另存去参", "另存去参", 3, "SaveParticipate", "", mainItemID4)

        cmdGroup.HasToolbar = True
        cmdGroup.HasMenu = True
        cmdGroup.Activate()

        For Each docType In docTypes
            Dim iCmdTab As ICommandTab
            ' A tab is built only when none with this title exists for the document type, so
            ' running this again adds no duplicate tabs.
            iCmdTab = iCmdMgr.GetCommandTab(docType, Title)
            If iCmdTab Is Nothing Then
                iCmdTab = iCmdMgr.AddCommandTab(docType, Title)
                Dim CmdTabBox As CommandTabBox
                CmdTabBox = iCmdTab.AddCommandTabBox()
                Dim cmdIDs(5) As Integer 'includes 0 end of array terminator
                Dim TextType(5) As Integer 'includes 0 end of array terminator

                cmdIDs(0) = cmdGroup.CommandID(cmdIndex0)
                TextType(0) = swCommandTabButtonTextDisplay_e.swCommandTabButton_TextBelow
                cmdIDs(1) = cmdGroup.CommandID(cmdIndex1)
                TextType(1) = swCommandTabButtonTextDisplay_e.swCommandTabButton_TextBelow
                cmdIDs(2) = cmdGroup.CommandID(cmdIndex2)
                TextType(2) = swCommandTabButtonTextDisplay_e.swCommandTabButton_TextBelow
                cmdIDs(3) = cmdGroup.CommandID(cmdIndex3)
                TextType(3) = swCommandTabButtonTextDisplay_e.swCommandTabButton_TextBelow

                ' Element 4 places the group's own toolbar in the box after the four buttons.
                cmdIDs(4) = cmdGroup.ToolbarId
                TextType(4) = swCommandTabButtonTextDisplay_e.swCommandTabButton_TextBelow

                ignorePrevious = CmdTabBox.AddCommands(cmdIDs, TextType)

                Dim CmdTabBox2 As CommandTabBox
                CmdTabBox2 = iCmdTab.AddCommandTabBox

                ' The second box holds only the toolbar entry, with its text beside it, and the
                ' separator below divides it from the first box.
                cmdIDs = New Integer(1) {}
                TextType = New Integer(1) {}

                cmdIDs(0) = cmdGroup.ToolbarId
                TextType(0) = swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal

                ignorePrevious = CmdTabBox2.AddCommands(cmdIDs, TextType)

                iCmdTab.AddSeparator(CmdTabBox2, cmdGroup.ToolbarId)
            End If
        Next

        ' Right-clicking a face in a part shows an item that calls CSCallbackFunction and is
        ' enabled through CSEnable.
        frame = iSwApp.Frame

        'Example showing how to add to the context-sensitive menus 

        resultCode = frame.AddMenuPopupIcon2(swDocumentTypes_e.swDocPART, swSelectType_e.swSelFACES, "third-partycontext-sensitive", addinID, "CSCallbackFunction", "CSEnable", "", cmdGroup.SmallMainIcon)

        'Example showing third-party pop-up menus 

        registerID = iSwApp.RegisterThirdPartyPopupMenu
        ' For parts, the menu under registerID gets a menu break, three named Test items, a
        ' separator and one entry with an empty name; each named item calls TestCallback and is
        ' enabled by EnableTest.
        resultCode = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "Menu Break", addinID, "", "", "", "", "", swMenuItemType_e.swMenuItemType_MenuBreak)

        resultCode = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "Test1", addinID, "TestCallback", "EnableTest", "", "Test1", cmdGroup.SmallMainIcon, 0)
        resultCode = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "Test4", addinID, "TestCallback", "EnableTest", "", "Test4", cmdGroup.SmallMainIcon, 0)
        resultCode = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "separator", addinID, "", "", "", "", "", swMenuItemType_e.swMenuItemType_Separator)
        resultCode = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "Test5", addinID, "TestCallback", "EnableTest", "", "Test5", cmdGroup.SmallMainIcon, 0)
        resultCode = iSwApp.AddItemToThirdPartyPopupMenu2(registerID, swDocumentTypes_e.swDocPART, "", addinID, "TestCallback", "EnableTest", "", "NoOp", cmdGroup.SmallMainIcon, 0)


        thisAssembly = Nothing
        iBmp.Dispose()
    End Sub

    Public Sub RemoveCommandMgr()
        iCmdMgr.RemoveCommandGroup(mainCmdGroupID)
    End Sub

    Public Function AddPMP() As Boolean

        ppage = New UserPMPage
        ' Init receives both the application and this add-in object.
        ppage.Init(iSwApp, Me)

    End Function

    Public Function RemovePMP() As Boolean
        ppage = Nothing
    End Function
#End Region
#Region "UserControl Functions"
    Sub CSCallbackFunction()

        ' Shows the pop-up menu built in AddCommandMgr at screen position 500,500.
        resultCode = SwApp.ShowThirdPartyPopupMenu(registerID, 500, 500)

    End Sub

    Function CSEnable() As Integer
        ' Returns 0 with no active document and 1 otherwise, so the context item is available only
        ' while a document is open.
        If iSwApp.ActiveDoc Is Nothing Then
            CSEnable = 0
        Else
            CSEnable = 1
        End If
    End Function

#End Region

#Region "Event Methods"
    Dim objs() As Object, obj As Object

    Public Sub AttachEventHandlers()
        AttachSWEvents()
        AttachEventsToAllDocuments()
    End Sub

    ''' <summary>
    ''' Application events are detached first, then every document handler. The keys are copied into
    ''' an array beforehand, so the loop does not depend on openDocs staying unchanged while
    ''' handlers detach.
    ''' </summary>
    Public Sub DetachEventHandlers()
        DetachSWEvents()

        Dim docHandler As DocumentEventHandler
        Dim key As ModelDoc2
        Dim numKeys As Integer = openDocs.Count
        If numKeys > 0 Then
            Dim keys(numKeys - 1) As Object
            openDocs.Keys.CopyTo(keys, 0)
            For Each key In keys
                docHandler = CType(openDocs.Item(key), DocumentEventHandler)
                docHandler.DetachEventHandlers()
                docHandler = Nothing
                key = Nothing
            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks the document list from GetFirstDocument through GetNext; repeat calls only add
    ''' documents that openDocs does not yet hold.
    ''' </summary>
    Public Sub AttachEventsToAllDocuments()
        Dim modDoc As ModelDoc2 = CType(iSwApp.GetFirstDocument(), ModelDoc2)
        While Not modDoc Is Nothing
            If Not openDocs.Contains(modDoc) Then
                AttachModelDocEventHandler(modDoc)
            End If
            modDoc = CType(modDoc.GetNext(), ModelDoc2)
        End While
    End Sub

    Public Function AttachModelDocEventHandler(ByVal modDoc As ModelDoc2) As Boolean
        Dim docHandler As DocumentEventHandler
        If modDoc Is Nothing Then
            ' Returns False when given Nothing.
            AttachModelDocEventHandler = False
        Else
            docHandler = Nothing
            If Not openDocs.Contains(modDoc) Then
                ' The handler subclass is chosen from the document's type, and Init and
                ' AttachEventHandlers run before the document is added to openDocs.
                Select Case modDoc.GetType()
                    Case swDocumentTypes_e.swDocPART
                        docHandler = New PartEventHandler()
                    Case swDocumentTypes_e.swDocASSEMBLY
                        docHandler = New AssemblyEventHandler()
                    Case swDocumentTypes_e.swDocDRAWING
                        docHandler = New DrawingEventHandler()
                End Select
                docHandler.Init(iSwApp, Me, modDoc)
                docHandler.AttachEventHandlers()
                openDocs.Add(modDoc, docHandler)
            End If
        End If
    End Function

    Public Sub DetachModelEventHandler(ByVal modDoc As ModelDoc2)
        ' Drops the document's entry from openDocs without calling the handler's
        ' DetachEventHandlers.
        Dim docHandler As DocumentEventHandler = CType(openDocs.Item(modDoc), DocumentEventHandler)
        openDocs.Remove(modDoc)
        modDoc = Nothing
        docHandler = Nothing
    End Sub

    Public Function SldWorks_ActiveDocChangeNotify() As Integer
    End Function

    Public Function SldWorks_DocumentLoadNotify2(ByVal docTitle As String, ByVal docPath As String) As Integer
    End Function

    ''' <summary>
    ''' A new document may not yet be tracked, so the whole list is rescanned; documents already
    ''' tracked are skipped.
    ''' </summary>
    Public Function SldWorks_FileNewNotify2(ByVal newDoc As Object, ByVal doctype As Integer, ByVal templateName As String) As Integer
        AttachEventsToAllDocuments()
    End Function

    Public Function SldWorks_ActiveModelDocChangeNotify() As Integer
    End Function

    Public Function SldWorks_FileOpenPostNotify(ByVal FileName As String) As Integer
        AttachEventsToAllDocuments()
    End Function

    Public Function SldWorks_InterfaceBrightnessChangeThemeNotify(ByVal Theme As Integer, ByRef Colors As Object) As Integer
        MsgBox("Interface brightness theme changed to (0 = light, 1 = medium, 2 = dark): " & Theme)
        ' Colors is cast to an Integer array, and its first element is shown as the FeatureManager
        ' tree colour.
        Dim colorValues As Integer() = CType(Colors, Integer())
        MsgBox("FeatureManager design tree color: " & colorValues(0))
    End Function

#End Region

#Region "UserPMPage Handler"
    ''' <summary>
    ''' Opens the SWFastPreservation form; the first command item calls it by name.
    ''' </summary>
    Public Sub CreateCube()
        Dim fastForm As Object
        fastForm = New SWFastPreservation
        fastForm.Show()
    End Sub

    ''' <summary>
    ''' Issues a sequential number: reads the first row of PureWater, zero-pads its Water value to
    ''' Digits characters into sPadStr, then stores Water + 1 back to that row. sPadStr stays empty
    ''' when the table has no rows.
    ''' </summary>
    Public Sub GetsMaxWater(ByRef sPadStr As String)
        sPadStr = ""
        Dim Connstring As String = "Provider=SQLOLEDB;Persist Security Info=False;Data Source=192.168.55.41;Initial Catalog=OBRIVIO;User ID=sa;Password='" & Trim(password) & "';"
        Dim MyConnection As ADODB.Connection = New ADODB.Connection
        Dim MyRecordset As ADODB.Recordset = New ADODB.Recordset
        Dim sSql As String
        Dim OldPureWater As String
        Dim Digits As Integer

        MyConnection.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A timeout of 0 makes ADO wait without limit, both when connecting and when running
        ' commands.
        MyConnection.ConnectionTimeout = 0
        MyConnection.CommandTimeout = 0
        MyConnection.Open(Connstring)

        If MyRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then MyRecordset.Close()
        sSql = "SELECT top 1 * from PureWater "
        ' A static client cursor with pessimistic locking lets the row be edited and written back
        ' through Update.
        MyRecordset.Open(sSql, MyConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        If MyRecordset.EOF = False Then
            OldPureWater = MyRecordset.Fields("Water").Value
            Digits = MyRecordset.Fields("Digits").Value
            ZeroFill(OldPureWater, Digits, sPadStr)
            ' The number handed out is the old value, and the row then holds the next one.
            MyRecordset.Fields("Water").Value = CInt(OldPureWater) + 1
            MyRecordset.Update()
        End If
        MyRecordset.Close()

        MyConnection.Close()
    End Sub

    ''' <summary>
    ''' Appends zeros and then water to SortLineNumber so that water fills Digits characters: water
    ''' '42' with Digits 5 runs the loop 5 - 2 = 3 times and appends '00042'. When water already has
    ''' Digits or more characters, the loop does not run and water is appended as it is.
    ''' </summary>
    Public Sub ZeroFill(ByVal water As String, ByVal Digits As Integer, ByRef SortLineNumber As String)
        If water.EndsWith("0") = False Then
            Dim StrLen As Int32 = Len(water)
            Dim Temp As String = ""
            Dim i
            For i = 0 To Digits - StrLen - 1
                Temp = Temp & "0"
            Next i
            SortLineNumber = SortLineNumber & Temp & water
        Else
            Dim Temp As String = ""
            Dim StrLen As Int32 = Len(water)
            Dim i
            For i = 0 To Digits - StrLen - 1
                Temp = Temp & "0"
            Next i
            SortLineNumber = SortLineNumber & Temp & water
        End If
    End Sub

    Private password As String = "<db-password>"


#End Region

#Region "Buchong"
    Dim boolstatus As Boolean
    Private currentFileName As String
    Private errors As Integer
    Private warnings As Integer

    Dim swModel As ModelDoc2
    Dim swConfMgr As ConfigurationManager
    Dim swConf As Configuration
    Dim swRootComp As Component2
    Dim FinishTime As Double
    Dim swFeatMgr As FeatureManager

    Dim TotalTime As Double
    Dim swModelDocExt As ModelDocExtension
    Private swExportPDFData As ExportPdfData
#End Region

#Region "论坛附加"
    ''' <summary>
    ''' Called by the second command item; like CreateCube, it opens SWFastPreservation.
    ''' </summary>
    Sub ShowPMP()
        Dim saveAsForm As Object
        saveAsForm = New SWFastPreservation
        saveAsForm.Show()
    End Sub
    Sub BrushYards()
        Dim codeForm As Form = New SWForm
        codeForm.Show()
    End Sub
    ''' <summary>
    ''' Opens the same form, but sets saveLogo through late binding on an Object before showing it.
    ''' </summary>
    Sub SaveParticipate()
        Dim saveAsForm As Object
        saveAsForm = New SWFastPreservation
        saveAsForm.saveLogo = "另存去参"
        saveAsForm.Show()
    End Sub
    ''' <summary>
    ''' Enable callback for the second command item; it returns 1 only while a document is active.
    ''' </summary>
    Function PMPEnable() As Integer
        If iSwApp.ActiveDoc Is Nothing Then
            PMPEnable = 0
        Else
            PMPEnable = 1
        End If
    End Function
#End Region


#Region "Test"
    ''' <summary>
    ''' Shared callback for every named item in the third-party pop-up menu.
    ''' </summary>
    Sub TestCallback()
        Debug.Print("Testcallback")
    End Sub
    Function EnableTest() As Integer
        If iSwApp.ActiveDoc Is Nothing Then
            EnableTest = 0
        Else
            EnableTest = 1
        End If
    End Function

#End Region
End Class
