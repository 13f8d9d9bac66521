''' <summary>The rules, branches and refusals that the jobs rest on.</summary>
Public Class RuleTests
    Inherits AddinFixture

    <Fact>
    Sub ParseFilenameCutsAtTheOccurrenceChosenFromTheCount()
        Dim one = "", three = ""
        ' Answer catches any message box ParseFilename shows. In both cases the expected result
        ' ends just before the last ".xxx", and the second input carries the " pxxx w" tail that
        ' CallbackName adds.
        Answer(Sub() one = Addin.ParseFilename("a.xxx.xxxZ", 1))
        Answer(Sub() three = Addin.ParseFilename("/d/a.xxx.xxx.xxx pxxx w", 1))
        Assert.Equal({"a.xxx", "/d/a.xxx.xxx"}, {one, three})
    End Sub

    ''' <summary>
    ''' Matches the signature of both ZeroFill methods, so one loop checks the add-in's and the
    ''' fast-save form's.
    ''' </summary>
    Delegate Sub Fill(water As String, digits As Integer, ByRef result As String)

    <Fact>
    Sub BothZeroFillsPadToDigitsAndAppend()
        Dim fastSave As New SWFastPreservation
        For Each fill In New Fill() {AddressOf Addin.ZeroFill, AddressOf fastSave.ZeroFill}
            Dim results = {("7", 4), ("10", 4), ("12345", 3)}.Select(Function(c)
                                                                         Dim s = "x"
                                                                         fill(c.Item1, c.Item2, s)
                                                                         Return s
                                                                     End Function)
            ' Zeros pad the number to the given digits, and the result is appended to what the
            ' ByRef string held: "7" with 4 gives x0007, while "12345" is longer than 3 and is
            ' appended whole.
            Assert.Equal({"x0007", "x0010", "x12345"}, results)
        Next
    End Sub

    <Fact>
    Sub SWFormZeroFillPadsToTwoDigitsAndTurnsDeepAssemblySerialsIntoLetters()
        Dim form As New SWForm
        form.Show()
        Dim fill = Function(water As String, level As Integer, type As String)
                       Dim s = ""
                       form.ZeroFill(water, s, level, type)
                       Return s
                   End Function
        ' Type "1" below level 3 pads to two digits and leaves 123 as it is. At level 3 the same
        ' type turns 2 into B, the letter the second level-3 assembly gets in the GetsMaxWater
        ' test, while type "2" at level 3 still pads to 07.
        Assert.Equal({"07", "10", "123", "B", "07"}, {fill("7", 2, "1"), fill("10", 1, "1"), fill("123", 1, "1"), fill("2", 3, "1"), fill("7", 3, "2")})
    End Sub

    <Fact>
    Sub SWFormPrefixRulesCutTheCodeByLevel()
        Dim form As New SWForm
        form.Show()
        Dim prefix = ""
        ' "ABC.01.07.00" has dots at indexes 3, 6 and 9. Asking for the second cuts at 6, and
        ' asking for the fourth, past the last, is expected to cut at the last dot, giving
        ' ABC.01.07.
        form.FindStrN("ABC.01.07.00", ".", 2, prefix)
        Assert.Equal("ABC.01", prefix)
        form.FindStrN("ABC.01.07.00", ".", 4, prefix)
        Assert.Equal("ABC.01.07", prefix)
        ' The expected prefixes keep the root and one segment fewer than the level: level 2 keeps
        ' ABC.07, and level 3 keeps ABC.01.07.
        form.TruncatePrefixesLevels("ABC.07.00.00", 2, prefix, "")
        Assert.Equal("ABC.07", prefix)
        form.TruncatePrefixesLevels("ABC.01.07.00", 3, prefix, "")
        Assert.Equal("ABC.01.07", prefix)
        Dim code = ""
        prefix = "ABC.01"
        ' At level 2 the serial is added to the prefix as 07, with .00 closing the code. At level
        ' 3, type "1" adds the letter B to the last prefix segment, type "2" puts the serial in
        ' the last code segment, and level 0 gives no code.
        form.GetDrwValue("7", 2, prefix, "1", code)
        Assert.Equal({"ABC.01.07.00", "ABC.01.07"}, {code, prefix})
        form.GetDrwValue("2", 3, prefix, "1", code)
        Assert.Equal({"ABC.01.07B.00", "ABC.01.07B"}, {code, prefix})
        form.GetDrwValue("7", 3, prefix, "2", code)
        Assert.Equal("ABC.01.07B.07", code)
        form.GetDrwValue("7", 0, prefix, "1", code)
        Assert.Equal("", code)
    End Sub

    <Fact>
    Sub FlowSheetGetsMaxWaterStartsANewRowAndMovesAnExistingOneOn()
        Dim form As New SWForm
        form.Show()
        Dim draw = Function(level As Integer, type As String, prefix As String)
                       Dim code = ""
                       form.GetsMaxWater(level, 0, code, type, prefix, "")
                       Return code & " " & prefix
                   End Function
        ' Counters outlive one call and, as the AssemPart test shows, one form. Each test uses its
        ' own prefix, so counters left by others don't move these expectations; each level-1 draw
        ' advances GM by one.
        Assert.Equal("GM.01.00.00 GM.01", draw(1, "1", "GM"))
        Assert.Equal("GM.02.00.00 GM.02", draw(1, "1", "GM"))
        Assert.Equal("GM.01.01.00 GM.01.01", draw(2, "1", "GM.01"))
        ' Level-3 assemblies take letters after the level-2 segment, while level-3 parts (type
        ' "2") number the fourth segment under the same prefix.
        Assert.Equal("GM.01.01A.00 GM.01.01A", draw(3, "1", "GM.01.01"))
        Assert.Equal("GM.01.01B.00 GM.01.01B", draw(3, "1", "GM.01.01"))
        Assert.Equal("GM.01.01.01 GM.01.01", draw(3, "2", "GM.01.01"))
        Assert.Equal("GM.01.01.02 GM.01.01", draw(3, "2", "GM.01.01"))
        ' After the level-1 counter is written as 50, the next two draws are expected to give 50
        ' and then 52.
        form.WriteMaxWater(1, 50, "1", "GM")
        Assert.Equal("GM.50.00.00 GM.50", draw(1, "1", "GM"))
        Assert.Equal("GM.52.00.00 GM.52", draw(1, "1", "GM"))
    End Sub

    <Fact>
    Sub FlowSheetWriteMaxWaterRaisesACounterAndNeverLowersIt()
        Dim form As New SWForm
        form.Show()
        Dim code = ""
        ' Writing 3 after 8 leaves the counter at 8, and writing 20 raises it. A type "2" draw at
        ' level 1 gives the two-segment code WM.08 without the .00 tail.
        form.WriteMaxWater(1, 8, "2", "WM")
        form.WriteMaxWater(1, 3, "2", "WM")
        form.GetsMaxWater(1, 0, code, "2", "WM", "")
        Assert.Equal("WM.08", code)
        form.WriteMaxWater(1, 20, "2", "WM")
        code = ""
        form.GetsMaxWater(1, 0, code, "2", "WM", "")
        Assert.Equal("WM.20", code)
    End Sub

    <Fact>
    Sub FastSaveOnlySavesNumberedDocumentsAndDrawingsAndLeavesReleasedOnesAlone()
        ' n is numbered by its 流水码, d is a drawing, and r carries a released lifecycle state.
        ' Emptying each file on disk before the click means any text found afterwards was written
        ' by the fast save.
        Dim files = {Doc("n.SLDPRT", "流水码=000005"), Doc("d.SLDDRW", "a=1"), Doc("r.SLDPRT", "PTC_WM_LIFECYCLE_STATE=已发布")}
        For Each file In files
            Open(file)
            IO.File.WriteAllText(file, "")
            Click("快速保存")
        Next
        Assert.Equal({"流水码=000005", "a=1", ""}, files.Select(Function(f) IO.File.ReadAllText(f).Trim()))
        ' Each click is expected to save at once or refuse, without leaving a fast-save form open.
        Assert.All(Application.OpenForms.OfType(Of SWFastPreservation)(), Sub(f) Assert.True(f.IsDisposed))
    End Sub

    <Fact>
    Sub FastSaveRefusesAnEmptyName()
        Session.NewDocument(1)
        Click("快速保存")
        Dim form = Shown(Of SWFastPreservation)()
        form.TextBox2.Text = ""
        ' An empty name sets the ErrorProvider message on TextBox2, and the document keeps its
        ' empty path, so nothing was saved.
        form.Button1.PerformClick()
        Assert.Equal("名称不能为空！", form.ErrorProvider1.GetError(form.TextBox2))
        Assert.Equal("", Session.Active.GetPathName())
    End Sub

    <Fact>
    Sub NumberingRefusesAnEmptyTopCodeAndLeavesAPartAlone()
        Open(Doc("e.SLDASM", "UPLOAD_SOFT_TYPE=com.obrivio.pdm.ProjectProduct"))
        Click("文件刷码")
        Dim form = Shown(Of SWForm)()
        ' Without 物料编码 the project product is refused with a message. After that form is closed, a
        ' part of type AssemPart gets no message and keeps its code.
        Assert.Equal({"请先填写顶层编码再执行此操作！"}, Answer(AddressOf form.Button1.PerformClick))
        form.Close()
        Dim part = Open(Doc("p.SLDPRT", "物料编码=E.00.00.00", "UPLOAD_SOFT_TYPE=com.obrivio.pdm.AssemPart"))
        Click("文件刷码")
        Assert.Empty(Answer(AddressOf Shown(Of SWForm)().Button1.PerformClick))
        Assert.Equal("E.00.00.00", Prop(part, "物料编码"))
    End Sub

    <Fact>
    Sub NumberingStartsEachSiblingBelowAnAssemblyWithoutCodeFromTheSamePrefix()
        Doc("a.SLDASM", "制造类型=自制件", "+b.SLDASM")
        Doc("b.SLDASM", "制造类型=自制件", "+c.SLDASM")
        Doc("c.SLDASM", "制造类型=外购件", "+d1.SLDASM", "+d2.SLDASM")
        Doc("d1.SLDASM", "制造类型=自制件")
        Doc("d2.SLDASM", "制造类型=自制件")
        Open(Doc("top.SLDASM", "物料编码=SIB.00.00.00", "UPLOAD_SOFT_TYPE=com.obrivio.pdm.ProjectProduct", "+a.SLDASM"))
        Click("文件刷码")
        Answer(AddressOf Shown(Of SWForm)().Button1.PerformClick)
        ' c is 外购件 and gets no code, so d1 and d2 below it both start from b's prefix SIB.01.01
        ' and take the letters A and B in order.
        Assert.Equal({"SIB.01.01A.00", "SIB.01.01B.00"}, {"d1", "d2"}.Select(Function(d) Prop(Session.Find(Path.Combine(Folder, d & ".SLDASM")), "物料编码")))
    End Sub

    <Fact>
    Sub NumberingAnAssemPartRaisesItsLevelCounterAndNumbersChildrenBelowIt()
        Doc("s.SLDASM", "制造类型=自制件")
        Dim top = Open(Doc("ap.SLDASM", "物料编码=AP.07.00.00", "UPLOAD_SOFT_TYPE=com.obrivio.pdm.AssemPart", "+s.SLDASM"))
        Click("文件刷码")
        Answer(AddressOf Shown(Of SWForm)().Button1.PerformClick)
        ' The AssemPart top keeps AP.07 and its child is numbered below it as AP.07.01.00. A fresh
        ' SWForm then draws AP.08 at level 1, so numbering raised an AP counter that outlives the
        ' form.
        Assert.Equal("AP.07.01.00", Prop(Session.Find(Path.Combine(Folder, "s.SLDASM")), "物料编码"))
        Dim form As New SWForm
        form.Show()
        Dim code = ""
        form.GetsMaxWater(1, 0, code, "1", "AP", "")
        Assert.Equal("AP.08.00.00", code)
    End Sub

    <Fact>
    Sub EnableCallbacksGreyItemsOutWithoutADocument()
        ' The fixture closed every document, so all three enable callbacks return 0 and the stub's
        ' Enabled check greys out the 文件另存 button. NewDocument's Activate raises Changed, and
        ' Redraw rebuilds the buttons with the new enable values.
        Assert.Equal({0, 0, 0}, {Addin.CSEnable(), Addin.EnableTest(), Addin.PMPEnable()})
        Assert.False(Button("文件另存").Enabled)
        Session.NewDocument(1)
        Assert.Equal({1, 1, 1}, {Addin.CSEnable(), Addin.EnableTest(), Addin.PMPEnable()})
        Assert.True(Button("文件另存").Enabled)
    End Sub
End Class
