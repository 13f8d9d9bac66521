Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>One test a job of the add-in, run in the stand-in SOLIDWORKS.</summary>
Public Class JobTests
    Inherits AddinFixture

    ''' <summary>
    ''' The fixture's StartAddins has already run the add-in's ComRegisterFunction method, so the
    ''' keys are read without registering again. Register with ComUnregisterFunctionAttribute then
    ''' does what Main does for "/u", and the next test's fixture writes the keys back.
    ''' </summary>
    <Fact>
    Sub RegisterWritesTheAddinKeysAndUnregisterRemovesThem()
        Dim id = "{" & GetType(SwAddin).GUID.ToString() & "}"
        Dim addinKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\SOLIDWORKS\Addins\" & id)
        Assert.Equal("SwVBAddin1", addinKey.GetValue("Title"))
        Assert.Equal("SwVBAddin1third-party pop-up menus", addinKey.GetValue("Description"))
        ' A startup value of 1 under AddInsStartup is what StartAddins checks before it creates
        ' and connects the add-in class.
        Assert.Equal(1, Registry.CurrentUser.OpenSubKey("Software\SOLIDWORKS\AddInsStartup\" & id).GetValue(Nothing))
        MainWindow.Register(GetType(SwAddin).Assembly, GetType(ComUnregisterFunctionAttribute))
        Assert.Null(Registry.LocalMachine.OpenSubKey("SOFTWARE\SOLIDWORKS\Addins\" & id))
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\SOLIDWORKS\AddInsStartup\" & id))
    End Sub

    <Fact>
    Sub LoadAddsToolbarTabsFileTypesMenusAndTracksOpenDocuments()
        ' A part is opened before the restart, so the table assertion at the end shows that a
        ' newly connected add-in picks up documents already open. StopAddins clears PopupItems and
        ' ContextItems, so the one context item and six pop-up items counted here come from the
        ' second start alone.
        Dim part = Open(Doc("p.SLDPRT"))
        Window.StopAddins()
        Window.StartAddins(GetType(SwAddin).Assembly)
        Addin = CType(Window.Addins(0), SwAddin)
        ' StopAddins leaves Session.Groups alone, so Single fails if the first connection's group
        ' were still listed.
        Dim group = Session.Groups.Single()
        Assert.Equal("科仪工具集", group.Title)
        Assert.Equal({"快速保存", "文件另存", "文件刷码", "另存去参"}, group.Items.Select(Function(i) i.Text))
        ' 1, 2 and 3 are swDocPART, swDocASSEMBLY and swDocDRAWING, the same indexes that Load
        ' gives .SLDPRT, .SLDASM and .SLDDRW.
        Assert.Equal({1, 2, 3}, Session.Tabs.Where(Function(t) t.Name = "科仪工具集").Select(Function(t) t.DocType))
        Assert.Contains(Session.SaveAsTypes, Function(i) i.Extension = "xxx" AndAlso i.Callback = "XXX_FileSave")
        Assert.Contains(Session.OpenTypes, Function(i) i.Extension = "xxx" AndAlso i.Callback = "XXX_FileOpen")
        Assert.Equal("CSCallbackFunction", Session.ContextItems.Single().Callback)
        Assert.Equal(6, Session.PopupItems.Count)
        Assert.IsType(Of PartEventHandler)(Addin.OpenDocumentsTable(part))
    End Sub

    <Fact>
    Sub UnloadRemovesFileTypesCommandGroupAndEveryHandler()
        Open(Doc("p.SLDPRT"))
        ' StopAddins in the stub clears only the pop-up and context items, so empty groups and
        ' file types show that DisconnectFromSW removed them. The new document then fires
        ' FileNewNotify2, and the table staying empty shows that no handler still reacts to it.
        Window.StopAddins()
        Assert.Empty(Session.Groups)
        Assert.Empty(Session.SaveAsTypes)
        Assert.Empty(Session.OpenTypes)
        Assert.Equal(0, Addin.OpenDocumentsTable.Count)
        Session.NewDocument(1)
        Assert.Equal(0, Addin.OpenDocumentsTable.Count)
    End Sub

    <Fact>
    Sub SaveAsXxxShowsTheNameParsedFromTheHostsCallbackName()
        Open(Doc("Part1.SLDPRT"))
        Dim file = Path.Combine(Folder, "Part1.xxx")
        ' Part1.SLDPRT loads with DocType 1, so SaveAs finds the xxx type added for parts and
        ' passes "<Folder>/Part1.xxx Part1xxx w" from CallbackName. The expected message holds the
        ' path alone.
        Assert.Equal({"XXX_FileSave = " & file}, Answer(Sub() Window.SaveAs(file)))
    End Sub

    <Fact>
    Sub OpenXxxShowsTheNameParsedFromTheHostsCallbackName()
        Dim file = Path.Combine(Folder, "a.xxx")
        ' a.xxx is never written: OpenFile matches the xxx extension in OpenTypes and passes the
        ' callback name without reading the file, so OpenDoc6 is not reached.
        Assert.Equal({"XXX_FileOpen = " & file}, Answer(Sub() Window.OpenFile(file)))
    End Sub

    <Fact>
    Sub FastSaveNumbersANewPartAndSavesItAsTheChosenFile()
        ' A new part has an empty path, which is the case the fast-save form is checked on here.
        Session.NewDocument(1)
        Click("快速保存")
        Dim form = Shown(Of SWFastPreservation)()
        Dim serial = form.TextBox1.Text
        Assert.Matches("^\d{6}$", serial)
        form.TextBox2.Text = "Bracket"
        Dim file = Path.Combine(Folder, serial & "_Bracket.SLDPRT")
        ' Answer types the expected file into the save dialog that Button1 opens. The file's lines
        ' then show the serial, the typed name and 自制件 as the type the form is expected to fill
        ' in.
        Answer(AddressOf form.Button1.PerformClick, file)
        Assert.Equal({"流水码=" & serial, "名称=Bracket", "制造类型=自制件"}, IO.File.ReadAllLines(file))
        Assert.Equal(file, Session.Active.GetPathName())
    End Sub

    <Fact>
    Sub SaveAsOpensTheFormOnTheActiveDocument()
        ' Properties read by Load are expected to pre-fill the form, and a plain Save As leaves
        ' saveLogo empty, unlike 另存去参 in the next test.
        Open(Doc("s.SLDPRT", "名称=Shaft", "制造类型=外购件"))
        Click("文件另存")
        Dim form = Shown(Of SWFastPreservation)()
        Assert.Equal({"Shaft", "外购件", ""}, {form.TextBox2.Text, form.ComboBox1.Text, form.saveLogo})
    End Sub

    <Fact>
    Sub SaveWithoutParametersOpensTheFormWithItsLogo()
        Session.NewDocument(1)
        Click("另存去参")
        Assert.Equal("另存去参", Shown(Of SWFastPreservation)().saveLogo)
    End Sub

    <Fact>
    Sub NumberingGivesEveryQualifyingComponentACode()
        ' suppressed.SLDASM is never written, so Load adds it as a suppressed component. The other
        ' three files are written before Open, so Load reads them as real components.
        Dim top = Doc("top.SLDASM", "物料编码=NUM.00.00.00", "UPLOAD_SOFT_TYPE=com.obrivio.pdm.ProjectProduct", "+suppressed.SLDASM", "+sub.SLDASM", "+bought.SLDPRT")
        Doc("sub.SLDASM", "制造类型=自制件", "+p.SLDPRT")
        Doc("p.SLDPRT", "制造类型=自制件")
        Doc("bought.SLDPRT", "制造类型=外购件")
        Open(top)
        Click("文件刷码")
        Dim form = Shown(Of SWForm)()
        Assert.Equal({"top-1", "NUM.00.00.00"}, {form.SWName.Text, form.SWNumber.Text})
        Assert.Equal({"创建成功!"}, Answer(AddressOf form.Button1.PerformClick))
        Dim codes = {"sub.SLDASM", "p.SLDPRT", "bought.SLDPRT"}.Select(Function(f) Session.Find(Path.Combine(Folder, f)))
        ' sub, a 自制件 assembly one level below the top, is expected to get NUM.01.00.00, its part
        ' NUM.01.00.01 under that prefix, and the 外购件 part no code. 代号 is expected to match 物料编码
        ' for each.
        Assert.Equal({"NUM.01.00.00", "NUM.01.00.01", ""}, codes.Select(Function(d) Prop(d, "物料编码")))
        Assert.Equal({"NUM.01.00.00", "NUM.01.00.01", ""}, codes.Select(Function(d) Prop(d, "代号")))
    End Sub

    <Fact>
    Sub PartContextMenuShowsThePopupMenuWhoseItemsReachTestCallback()
        Open(Doc("p.SLDPRT"))
        ' The menu is built from ContextItems for the active part. Clicking its one item is
        ' expected to replace Session.Menu with the pop-up menu that the next assertion reads.
        Window.ShowContextMenu(Point.Empty)
        Session.Menu.Items(0).PerformClick()
        ' BuildMenu turns a separator item into an empty-text entry here, and a menu break into no
        ' entry at all, only a column break.
        Assert.Equal({"Test1", "Test4", "", "Test5", "NoOp"}, Session.Menu.Items.Cast(Of ToolStripItem)().Select(Function(i) If(TypeOf i Is ToolStripSeparator, "", i.Text)))
        Dim log As New StringWriter
        Dim listener As New TextWriterTraceListener(log)
        Trace.Listeners.Add(listener)
        Session.Menu.Items(0).PerformClick()
        Trace.Listeners.Remove(listener)
        Session.Menu.Close()
        Assert.Contains("Testcallback", log.ToString())
    End Sub

    <Fact>
    Sub OpenDocumentsTableHoldsAHandlerPerDocumentAndAClosedOneLeavesIt()
        Dim part = Session.NewDocument(1)
        ' c.SLDPRT must exist before a.SLDASM is opened, or Load would add it as a suppressed
        ' component instead of loading it.
        Doc("c.SLDPRT")
        Dim assembly = Open(Doc("a.SLDASM", "+c.SLDPRT"))
        Dim drawing = Open(Doc("d.SLDDRW"))
        Dim component = Session.Find(Path.Combine(Folder, "c.SLDPRT"))
        Dim table = Addin.OpenDocumentsTable
        Assert.IsType(Of PartEventHandler)(table(part))
        Assert.IsType(Of AssemblyEventHandler)(table(assembly))
        Assert.IsType(Of PartEventHandler)(table(component))
        Assert.IsType(Of DrawingEventHandler)(table(drawing))
        ' c was loaded only as a component, is not shown, and no other open document uses it, so
        ' Session.Close closes it with the assembly and both leave the table. d.SLDDRW then sorts
        ' before the new part's Part title.
        Session.Close(assembly)
        Assert.Equal({drawing, part}, table.Keys.Cast(Of ModelDoc2)().OrderBy(Function(d) d.GetTitle()))
    End Sub

    <Fact>
    Sub ThemeChangeShowsTheThemeAndTheFirstColour()
        ' SetTheme(2) picks DimGray and fires InterfaceBrightnessThemeChangeNotify with 2 and that
        ' colour in Win32 form, which the add-in is expected to show in two message boxes.
        Assert.Equal({"Interface brightness theme changed to (0 = light, 1 = medium, 2 = dark): 2", "FeatureManager design tree color: " & ColorTranslator.ToWin32(Color.DimGray)}, Answer(Sub() Window.SetTheme(2)))
    End Sub

    <Fact>
    Sub GetsMaxWaterHandsOutTheSerialZeroFilledAndMovesItOn()
        Dim first = "", second = ""
        Addin.GetsMaxWater(first)
        Addin.GetsMaxWater(second)
        Assert.Equal(6, first.Length)
        ' The first serial must be zero-filled to six digits and the second one higher when both
        ' are read as integers, for example 000041 then 000042.
        Assert.Equal(CInt(first) + 1, CInt(second))
    End Sub

    <Fact>
    Sub DrwTraverseComponentSavesAndClosesEachQualifyingComponentsDrawing()
        Doc("k.SLDPRT", "制造类型=自制件")
        Dim drawing = Doc("k.SLDDRW", "sheet = A3")
        Doc("o.SLDPRT", "制造类型=外购件")
        Dim top = Open(Doc("t.SLDASM", "+suppressed.SLDPRT", "+k.SLDPRT", "+o.SLDPRT"))
        Click("文件刷码")
        ' Clicking 文件刷码 opens the SWForm, and its traversal is then called directly on the root
        ' component of t.SLDASM.
        Shown(Of SWForm)().DrwTraverseComponent(top.ConfigurationManager.ActiveConfiguration.GetRootComponent3(True))
        ' Load trims "sheet = A3" into key sheet and value A3, so finding "sheet=A3" on disk shows
        ' that part k's drawing was saved again. Find returning Nothing shows it was closed, and
        ' the assembly stays active.
        Assert.Equal({"sheet=A3"}, IO.File.ReadAllLines(drawing))
        Assert.Null(Session.Find(drawing))
        Assert.Same(top, Session.Active)
    End Sub
End Class
