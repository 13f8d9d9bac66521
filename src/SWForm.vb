' Assigns hierarchical material codes to the components of the active SolidWorks assembly and
' writes them to each component's 物料编码 and 代号 custom properties. Per-prefix serial counters live
' in the FlowSheet table of a SQL Server database reached through ADODB. GetsMaxWater reads a
' counter, has GetDrwValue and ZeroFill format it into a code, and advances it, while
' WriteMaxWater creates a counter or only raises it. A button handler reads the top-level code and
' sets the shared field First to its leading segment. It then runs SLDASMTraverseComponent to code
' subassemblies and NewTraverseComponent to code parts, both recursing depth-first and using
' TruncatePrefixesLevels and FindStrN to cut a parent's code down to the prefix its children
' extend.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports ADODB

Public Class SWForm
    Dim hashTable0 As New Hashtable
    Dim hashTable1 As New Hashtable
    ''' <summary>
    ''' EnglishLetter maps 1 to 26 onto "A" to "Z"; ZeroFill reads it to turn a serial into the
    ''' letter used at the third structure level and deeper, so serial 3 becomes "C". A serial above
    ''' 26 finds no key.
    ''' </summary>
    Dim EnglishLetter As New Hashtable '英文字母
    Dim CintLetter As New Hashtable
    Dim MaxComponent As New Hashtable
    Dim MaxParts As New Hashtable
    ''' <summary>
    ''' Leading segment of the top-level code, the text before its first dot. The button handlers
    ''' set it before any traversal. TruncatePrefixesLevels returns it as the prefix for level-1
    ''' children, and both traversals treat a code starting with First and a dot as already
    ''' assigned.
    ''' </summary>
    Dim First As String = ""
    Public x As Integer = 1
    Public x1 As Integer = 1
    Dim DingCPrefix As String = ""
    ''' <summary>
    ''' Trimmed and spliced into the connection string that WriteMaxWater and GetsMaxWater each
    ''' build.
    ''' </summary>
    Dim password As String = "YOUR_DB_PASSWORD"

    ''' <summary>
    ''' The letter tables are filled before any SolidWorks call, so an early Return below still
    ''' leaves them ready for ZeroFill.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EnglishLetter.Add(1, "A")
        EnglishLetter.Add(2, "B")
        EnglishLetter.Add(3, "C")
        EnglishLetter.Add(4, "D")
        EnglishLetter.Add(5, "E")
        EnglishLetter.Add(6, "F")
        EnglishLetter.Add(7, "G")
        EnglishLetter.Add(8, "H")
        EnglishLetter.Add(9, "I")
        EnglishLetter.Add(10, "J")
        EnglishLetter.Add(11, "K")
        EnglishLetter.Add(12, "L")
        EnglishLetter.Add(13, "M")
        EnglishLetter.Add(14, "N")
        EnglishLetter.Add(15, "O")
        EnglishLetter.Add(16, "P")
        EnglishLetter.Add(17, "Q")
        EnglishLetter.Add(18, "R")
        EnglishLetter.Add(19, "S")
        EnglishLetter.Add(20, "T")
        EnglishLetter.Add(21, "U")
        EnglishLetter.Add(22, "V")
        EnglishLetter.Add(23, "W")
        EnglishLetter.Add(24, "X")
        EnglishLetter.Add(25, "Y")
        EnglishLetter.Add(26, "Z")

        CintLetter.Add("A", 1)
        CintLetter.Add("B", 2)
        CintLetter.Add("C", 3)
        CintLetter.Add("D", 4)
        CintLetter.Add("E", 5)
        CintLetter.Add("F", 6)
        CintLetter.Add("G", 7)
        CintLetter.Add("H", 8)
        CintLetter.Add("I", 9)
        CintLetter.Add("J", 10)
        CintLetter.Add("K", 11)
        CintLetter.Add("L", 12)
        CintLetter.Add("M", 13)
        CintLetter.Add("N", 14)
        CintLetter.Add("O", 15)
        CintLetter.Add("P", 16)
        CintLetter.Add("Q", 17)
        CintLetter.Add("R", 18)
        CintLetter.Add("S", 19)
        CintLetter.Add("T", 20)
        CintLetter.Add("U", 21)
        CintLetter.Add("V", 22)
        CintLetter.Add("W", 23)
        CintLetter.Add("X", 24)
        CintLetter.Add("Y", 25)
        CintLetter.Add("Z", 26)
        ' CreateObject obtains the SolidWorks application through COM. The fields set from here on
        ' are shared with the other handlers.
        swApp = CreateObject("SldWorks.Application")
        swModel = swApp.ActiveDoc
        If (swModel Is Nothing) Then
            Return
        End If
        swConfMgr = swModel.ConfigurationManager
        swConf = swConfMgr.ActiveConfiguration
        swRootComp = swConf.GetRootComponent3(True)
        If (swRootComp Is Nothing) Then
            Return
        End If
        Dim Value As String = ""
        Dim ResolvedValue As String = ""
        Dim wasResolved As Boolean
        Dim swDocExt As ModelDocExtension
        Dim swCustPropMgr As CustomPropertyManager
        swDocExt = swRootComp.GetModelDoc2.Extension
        ' An empty configuration name selects the document-level custom properties rather than a
        ' configuration-specific set.
        swCustPropMgr = swDocExt.CustomPropertyManager("")
        swFeatMgr = swModel.FeatureManager
        ' Get5 fills Value with the raw property text and ResolvedValue with its evaluated form;
        ' only the raw text is shown and used.
        swCustPropMgr.Get5("物料编码", True, Value, ResolvedValue, wasResolved)
        SWName.Text = swRootComp.Name2
        SWNumber.Text = Value
        ReturnValue = Value

    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        swApp = CreateObject("SldWorks.Application")
        swModel = swApp.ActiveDoc
        If (swModel Is Nothing) Then
            Return
        End If
        swConfMgr = swModel.ConfigurationManager
        swConf = swConfMgr.ActiveConfiguration
        swRootComp = swConf.GetRootComponent3(True)
        If (swRootComp Is Nothing) Then
            Return
        End If
        Dim Value As String = ""
        Dim ResolvedValue As String = ""
        Dim UploadSoftType As String = ""
        Dim ResolvedUploadSoftType As String = ""
        Dim swCustPropMgr As CustomPropertyManager
        Dim wasResolved As Boolean
        Dim swDocExt As ModelDocExtension
        swDocExt = swRootComp.GetModelDoc2.Extension
        swCustPropMgr = swDocExt.CustomPropertyManager("")
        swFeatMgr = swModel.FeatureManager
        swConfMgr = swModel.ConfigurationManager
        swConf = swConfMgr.ActiveConfiguration
        swRootComp = swConf.GetRootComponent3(True)
        swFeatMgr = swModel.FeatureManager
        swCustPropMgr.Get5("物料编码", True, Value, ResolvedValue, wasResolved)
        swCustPropMgr.Get5("UPLOAD_SOFT_TYPE", True, UploadSoftType, ResolvedUploadSoftType, wasResolved)
        ' Every generated code is built from the leading segment of this top-level code, so an
        ' empty one stops the whole operation.
        If Value.Equals("") Then
            MsgBox("请先填写顶层编码再执行此操作！")
        Else
            If UploadSoftType.Equals("com.obrivio.pdm.ProjectProduct") Or UploadSoftType.Equals("com.obrivio.pdm.RADProduct") Then
                ' Mid with a length of IndexOf(".") keeps the characters before the first dot, so
                ' "ABC.00.00.00" gives "ABC".
                Dim strFrist As String = Mid(Value, 1, Value.IndexOf(".")) '获取第一段固定名称  
                First = strFrist
                ' For any document but an assembly nothing is numbered, yet the success message
                ' below still shows.
                If swModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                    ' The subassembly pass must run first. NewTraverseComponent keeps any code
                    ' that already starts with First and uses it as the source of the prefix for
                    ' that assembly's children, so parts end up hung under the codes given here.
                    SLDASMTraverseComponent(swRootComp, 1, Value, strFrist)
                    NewTraverseComponent(swRootComp, 1, strFrist, Value)
                End If
            ElseIf UploadSoftType.Equals("com.obrivio.pdm.AssemPart") Or UploadSoftType.Equals("com.obrivio.pdm.WeldPart") Then
                '自制件 正在工作 A      配套件 正在工作 空             
                Dim strArray() As String = Value.Split(".")
                ' Part types accept only a code whose third segment is "00". Any other code
                ' returns without a message or numbering.
                If strArray(2).Equals("00") Then
                    Dim FName As String
                    Dim strFrist As String = Mid(Value, 1, Value.IndexOf(".")) '获取第一段固定名称  
                    First = strFrist
                    FName = strFrist
                    ' A second segment of 51 skips numbering but still reports success. 51 is also
                    ' the serial a type-1 counter skips when GetsMaxWater advances it from 50.
                    If CInt(strArray(1)) <> 51 Then
                        ' strArray(1) + 1 is numeric addition under late binding, so "05" gives 6.
                        ' WriteMaxWater raises the level-1 counter for First to at least 6, so the
                        ' next level-1 serial drawn for this prefix is 06 or later.
                        WriteMaxWater(1, strArray(1) + 1, "1", FName) '获取流水号最大数并写入日志表
                        ' Starting at level 2 makes TruncatePrefixesLevels cut the top code to its
                        ' first two segments, so under "ABC.05.00.00" subassemblies are numbered
                        ' "ABC.05.NN.00".
                        SLDASMTraverseComponent(swRootComp, 2, Value, strFrist)
                        NewTraverseComponent(swRootComp, 2, strFrist, Value)
                    End If
                Else
                    Return
                End If
            End If
            MsgBox("创建成功!")
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' 获取流水号的最大序号并保存到数据表中
    ''' </summary>
    ''' <param name="nLevel">层级</param>
    ''' <param name="Water">最大的流水号</param>
    ''' <param name="Type">1表中间节点 2末梢节点</param>
    ''' <param name="Prefix">前缀</param>
    ''' <remarks></remarks>
    Public Sub WriteMaxWater(nLevel As Long, Water As Integer, Type As String, Prefix As String)
        Dim ConnStr As String = "Provider=SQLOLEDB;Persist Security Info=False;Data Source=" & "192.168.55.41" & ";Initial Catalog=" & "OBRIVIO" & ";User ID=" & "sa" & ";Password='" & Trim(password) & "';"
        Dim Cnn As New ADODB.Connection()
        Dim rs As New ADODB.Recordset()
        Dim cmd As New ADODB.Command
        Cnn.CursorLocation = CursorLocationEnum.adUseClient
        ' A ConnectionTimeout and CommandTimeout of 0 make ADO wait without limit for the
        ' connection and for each command.
        Cnn.ConnectionTimeout = 0
        Cnn.CommandTimeout = 0
        Cnn.Open(ConnStr)
        Dim strSql As String
        If rs.State = ObjectStateEnum.adStateOpen Then
            rs.Close()
        End If
        ' Counters are keyed by prefix plus type, where "1" marks a structure node and "2" a leaf.
        ' TOP 1 reads a single row.
        strSql = "SELECT top 1 * from FlowSheet where Perfix=? and Type=?"
        cmd.ActiveConnection = Cnn
        cmd.CommandText = strSql
        ' The positional ? placeholders bind in append order, so Perfix has to be appended before
        ' Type.
        cmd.Parameters.Append(cmd.CreateParameter("Perfix", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 4000, Trim(Prefix)))
        cmd.Parameters.Append(cmd.CreateParameter("Type", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 4000, Trim(Type)))

        ' A static client-side cursor with pessimistic locking lets AddNew and Update write back
        ' through the same recordset.
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockPessimistic)
        If rs.EOF Then
            rs.AddNew()
            rs.Fields("Lever").Value = nLevel
            rs.Fields("Water").Value = Water
            rs.Fields("Perfix").Value = Prefix
            rs.Fields("Type").Value = CInt(Type)
            rs.Update()
        Else
            Dim StoredWater As Integer = CInt(rs.Fields("Water").Value)
            ' The counter only rises. Stored 9 with Water 6 leaves 9, so a smaller serial never
            ' moves it back.
            If StoredWater < Water Then '大于时更新
                rs.Fields("Water").Value = Water
                rs.Update()
            End If
        End If
        rs.Close()
        Cnn.Close()
    End Sub

    ''' <summary>
    ''' Codes qualifying subassemblies only; parts are left for NewTraverseComponent. WriteVaule is
    ''' the parent's code and Prefix the parent's prefix. Each child assembly's code, new or kept,
    ''' becomes the WriteVaule its own children receive.
    ''' </summary>
    Public Sub SLDASMTraverseComponent(ByVal swComp As Component2, ByVal nLevel As Long, ByVal WriteVaule As String, ByVal Prefix As String)
        Dim i As Long
        Dim swChildComp As Component2
        Dim vChildComp As Object
        vChildComp = swComp.GetChildren
        For i = 0 To UBound(vChildComp)
            swChildComp = vChildComp(i)
            ' A child with no loaded model exposes no custom properties. It is skipped together
            ' with its whole subtree, because the recursion call sits further down in the loop.
            If swChildComp.GetModelDoc2 Is Nothing Then Continue For
            Dim swCustPropMgr As CustomPropertyManager
            Dim swDocExt As ModelDocExtension
            swDocExt = swChildComp.GetModelDoc2.Extension
            swCustPropMgr = swDocExt.CustomPropertyManager("")

            Dim Value As String = ""
            Dim ResolvedValue As String = ""
            Dim Prefixs As String = ""
            Dim sCode As String = ""
            Dim ControlType As String = ""
            Dim ResolvedControlType As String = ""
            Dim LifecycleState As String = ""
            Dim ResolvedLifecycleState As String = ""
            Dim Revision As String = ""
            Dim ResolvedRevision As String = ""
            Dim wasResolved As Boolean
            Dim NewWater As Integer
            ' The upper-case test catches any path containing .SLDASM. Any other child keeps sCode
            ' empty, so its children receive an empty WriteVaule.
            If UCase(swChildComp.GetPathName).Contains(".SLDASM") Then
                If Not WriteVaule.Equals("") Then
                    ' The parent's code is cut to the prefix for this depth. Level 1 gives First,
                    ' level 2 turns "ABC.05.00.00" into "ABC.05", and deeper levels turn
                    ' "ABC.05.07.00" into "ABC.05.07".
                    TruncatePrefixesLevels(WriteVaule, nLevel, Prefix, swChildComp.GetPathName()) '获取写入的前缀 最后去获取流水号
                End If

                swCustPropMgr.Get5("制造类型", True, ControlType, ResolvedControlType, wasResolved)
                swCustPropMgr.Get5("PTC_WM_LIFECYCLE_STATE", True, LifecycleState, ResolvedLifecycleState, wasResolved)
                swCustPropMgr.Get5("PTC_WM_REVISION", True, Revision, ResolvedRevision, wasResolved)
                swCustPropMgr.Get5("物料编码", True, Value, ResolvedValue, wasResolved)
                ' Only 自制件 components qualify, and only if they are 正在工作 at revision A or have no
                ' lifecycle state. Any other assembly keeps its properties and passes an empty
                ' code down.
                If (ControlType.Equals("自制件") And LifecycleState.Equals("正在工作") And Revision.Equals("A")) Or (ControlType.Equals("自制件") And LifecycleState.Equals("")) Then
                    ' A code that starts with First and a dot is kept and becomes the children's
                    ' parent code. Otherwise a new serial is drawn and written to both 物料编码 and
                    ' 代号.
                    If (Value.Equals("") Or Not Value.StartsWith(First & ".")) Then ' 判断去掉这个值是否为空
                        ' Draws a type-1 serial at this depth under Prefix. For example, level 2
                        ' with Prefix "ABC.05" and a stored counter of 7 gives "ABC.05.07.00".
                        GetsMaxWater(nLevel, NewWater, sCode, "1", (Prefix), Prefixs) '获取流水号最大数并写入日志表
                        swCustPropMgr.Set2("物料编码", sCode)
                        swCustPropMgr.Set2("代号", sCode)
                    ElseIf (Not Value.Equals("")) And Value.StartsWith(First & ".") Then
                        sCode = Value
                    End If
                End If


            End If

            ' TruncatePrefixesLevels changes Prefix ByRef, but GetsMaxWater gets a copy. When
            ' WriteVaule is empty nothing resets Prefix, so a value that GetsMaxWater narrowed for
            ' one child would carry into later siblings.
            SLDASMTraverseComponent(swChildComp, nLevel + 1, sCode, Prefix)

        Next i
    End Sub
    ''' <summary>
    ''' 打开图纸获取信息
    ''' </summary>
    ''' <param name="swComp"></param>
    ''' <remarks></remarks>
    Public Sub DrwTraverseComponent(ByVal swComp As Component2)
        ' Walks the subtree, and for each qualifying component opens the drawing whose path is the
        ' model path with its extension replaced by .SLDDRW. It positions that drawing's view
        ' frame, saves the drawing, closes it and then recurses into the child.
        Dim iErr As Long
        Dim iWarn As Long
        Dim i As Long
        Dim swChildComp As Component2
        Dim vChildComp As Object
        vChildComp = swComp.GetChildren
        For i = 0 To UBound(vChildComp)
            swChildComp = vChildComp(i)
            If swChildComp.GetModelDoc2 Is Nothing Then Continue For
            Dim swCustPropMgr As CustomPropertyManager
            Dim swDocExt As ModelDocExtension
            swDocExt = swChildComp.GetModelDoc2.Extension
            swCustPropMgr = swDocExt.CustomPropertyManager("")
            Dim strPaths As String = swChildComp.GetPathName()
            Dim ControlType As String = ""
            Dim ResolvedControlType As String = ""
            Dim LifecycleState As String = ""
            Dim ResolvedLifecycleState As String = ""
            Dim Revision As String = ""
            Dim ResolvedRevision As String = ""
            Dim wasResolved As Boolean
            swCustPropMgr.Get5("制造类型", True, ControlType, ResolvedControlType, wasResolved)
            swCustPropMgr.Get5("PTC_WM_LIFECYCLE_STATE", True, LifecycleState, ResolvedLifecycleState, wasResolved)
            swCustPropMgr.Get5("PTC_WM_REVISION", True, Revision, ResolvedRevision, wasResolved)
            If (ControlType.Equals("自制件") And LifecycleState.Equals("正在工作") And Revision.Equals("A")) Or (ControlType.Equals("自制件") And LifecycleState.Equals("")) Then
                ' A path with neither model extension leaves sPaths empty.
                Dim sPaths As String = ""
                If UCase(strPaths).Contains(".SLDASM") Then
                    sPaths = Replace(strPaths, ".SLDASM", ".SLDDRW")
                ElseIf UCase(strPaths).Contains(".SLDPRT") Then
                    sPaths = Replace(strPaths, ".SLDPRT", ".SLDDRW")
                End If


                Me.Name = Me.Name + " - 图纸"


                Dim swModel2 As ModelDoc2
                ' OpenDoc6 opens the path as a drawing with no options. iErr and iWarn receive the
                ' SolidWorks error and warning codes.
                swModel2 = swApp.OpenDoc6(sPaths, swDocumentTypes_e.swDocDRAWING, 0, "", iErr, iWarn)
                ' Put swModel2 in the foreground
                swModel2 = swApp.ActiveDoc
                Dim swView As ModelView
                swView = swModel2.ActiveView
                swView.FrameLeft = 0
                swView.FrameTop = 22
                swView = swModel2.ActiveView
                swView.FrameState = 1
                swApp.ActivateDoc2(Me.Name, False, iErr)
                swModel2 = swApp.ActiveDoc
                swView = swModel2.ActiveView
                swView.FrameState = 1
                ' Release the model
                swModel2.Save()
                swModel2 = Nothing
                ' CloseDoc is given the same path that was opened.
                swApp.CloseDoc(sPaths)
            End If
            DrwTraverseComponent(swChildComp)
        Next i
    End Sub

    ''' <summary>
    ''' 为装配添加信息
    ''' </summary>
    ''' <param name="swComp"></param>
    ''' <param name="nLevel"></param>
    ''' <param name="Prefix"></param>
    ''' <remarks></remarks>
    Public Sub NewTraverseComponent(ByVal swComp As Component2, ByVal nLevel As Long, ByVal Prefix As String, ByVal WriteVaule As String)
        ' Visits every child, parts included. A qualifying component without a First-prefixed code
        ' gets a new serial, while any other component passes its existing code down so its
        ' children are numbered beneath it. Prefix is ByVal here but is handed ByRef to
        ' TruncatePrefixesLevels and GetsMaxWater, so changes they make reach the recursive call.
        Dim i As Long
        Dim swChildComp As Component2
        Dim vChildComp As Object
        vChildComp = swComp.GetChildren

        For i = 0 To UBound(vChildComp) ' 逐层遍历装配体
            swChildComp = vChildComp(i)
            If swChildComp.GetModelDoc2 Is Nothing Then Continue For
            Dim swCustPropMgr As CustomPropertyManager
            Dim swDocExt As ModelDocExtension
            swDocExt = swChildComp.GetModelDoc2.Extension
            swCustPropMgr = swDocExt.CustomPropertyManager("")
            Dim strPaths As String = swChildComp.GetPathName()
            Dim Value As String = ""
            Dim ResolvedValue As String = ""
            Dim Prefixs As String = ""
            Dim ControlType As String = ""
            Dim ResolvedControlType As String = ""
            Dim LifecycleState As String = ""
            Dim ResolvedLifecycleState As String = ""
            Dim Revision As String = ""
            Dim ResolvedRevision As String = ""
            Dim wasResolved As Boolean
            Dim NewWater As Integer
            swCustPropMgr.Get5("制造类型", True, ControlType, ResolvedControlType, wasResolved)
            swCustPropMgr.Get5("PTC_WM_LIFECYCLE_STATE", True, LifecycleState, ResolvedLifecycleState, wasResolved)
            swCustPropMgr.Get5("PTC_WM_REVISION", True, Revision, ResolvedRevision, wasResolved)
            swCustPropMgr.Get5("物料编码", True, Value, ResolvedValue, wasResolved)
            '计算前缀值 WriteVaule 前值 nLevel 前层
            If Not WriteVaule.Equals("") Then
                ' The constant 3 cuts the parent's code at its third dot, whatever the depth.
                ' "ABC.05.07.00" gives "ABC.05.07", and the root code "ABC.00.00.00" gives
                ' "ABC.00.00". Prefix is recomputed for each sibling that has a non-empty
                ' WriteVaule.
                TruncatePrefixesLevels(WriteVaule, 3, Prefix, strPaths) '获取写入的前缀 最后去获取流水号
            End If
            Dim sCode As String = ""
            If (ControlType.Equals("自制件") And LifecycleState.Equals("正在工作") And Revision.Equals("A")) Or (ControlType.Equals("自制件") And LifecycleState.Equals("")) Then
                If (Value.Equals("") Or Not Value.StartsWith(First & ".")) Then ' 判断去掉这个值是否为空
                    ' Assemblies draw a type-1 structure serial and anything else a type-2 leaf
                    ' serial. A part with Prefix "ABC.05.07" and a stored counter of 3 becomes
                    ' "ABC.05.07.03".
                    If UCase(strPaths).EndsWith(".SLDASM") Then
                        GetsMaxWater(nLevel, NewWater, sCode, "1", Prefix, Prefixs) '获取流水号最大数并写入日志表
                    Else
                        GetsMaxWater(nLevel, NewWater, sCode, "2", Prefix, Prefixs) '获取流水号最大数并写入日志表
                    End If
                    swCustPropMgr.Set2("物料编码", sCode)
                    swCustPropMgr.Set2("代号", sCode)
                ElseIf (Not Value.Equals("")) And Value.StartsWith(First & ".") Then
                    sCode = Value
                End If
            Else
                ' An unqualified component still hands its existing code down, so qualifying parts
                ' below it are numbered under that code. If the code is empty, Prefix passes on
                ' unchanged.
                sCode = Value
            End If
            NewTraverseComponent(swChildComp, nLevel + 1, Prefix, sCode)

        Next i
    End Sub

   
    ''' <summary>
    ''' 获取流水号的最大号并判断是否需要收添加顺序
    ''' </summary>
    ''' <param name="NewWater">传入的最大流水号</param>
    ''' <param name="sPadStr">传入的进行缩进</param>
    ''' <param name="Type">当前的类型是1结构树还是2为件类型</param>
    ''' <remarks></remarks>
    Public Sub GetsMaxWater(nLevel As Long, ByRef NewWater As Integer, ByRef sPadStr As String, Type As String, ByRef Prefix As String, ByRef SPrefix As String) '总共有 54*54+26个组合值 不得大于52
        ' Reads the FlowSheet counter for Prefix and Type, builds a code from it in sPadStr and
        ' advances the counter. For a type-1 code, Prefix is also narrowed ByRef, through
        ' FindStrN, to the new code's own prefix.
        Dim ConnStr As String = "Provider=SQLOLEDB;Persist Security Info=False;Data Source=" & "192.168.55.41" & ";Initial Catalog=" & "OBRIVIO" & ";User ID=" & "sa" & ";Password='" & Trim(password) & "';"
        Dim Cnn As New ADODB.Connection()
        Dim rs As New ADODB.Recordset()
        Dim cmd As New ADODB.Command
        Cnn.CursorLocation = CursorLocationEnum.adUseClient
        Cnn.ConnectionTimeout = 0
        Cnn.CommandTimeout = 0
        Cnn.Open(ConnStr)
        Dim strSql As String
        If rs.State = ObjectStateEnum.adStateOpen Then
            rs.Close()
        End If
        strSql = "SELECT top 1 * from FlowSheet where Perfix=? and Type=?"
        cmd.ActiveConnection = Cnn
        cmd.CommandText = strSql
        cmd.Parameters.Append(cmd.CreateParameter("Perfix", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 4000, Trim(Prefix)))
        cmd.Parameters.Append(cmd.CreateParameter("Type", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 4000, Trim(Type)))

        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockPessimistic)
        ' With no counter yet, the first code takes serial 01, or letter A at level 3 and deeper,
        ' and 2 is stored as the next serial.
        If rs.EOF Then
            If Type.Equals("1") Then
                If nLevel.Equals(1) Then
                    rs.AddNew()
                    rs.Fields("Lever").Value = nLevel
                    rs.Fields("Water").Value = 2
                    rs.Fields("Perfix").Value = Prefix
                    rs.Fields("Type").Value = CInt(Type)
                    rs.Update()
                    ' For example, Prefix "ABC" gives "ABC.01.00.00", and FindStrN narrows Prefix
                    ' to "ABC.01".
                    sPadStr = Prefix + ".01.00.00"
                    FindStrN(sPadStr, ".", nLevel + 1, Prefix)
                ElseIf nLevel.Equals(2) Then
                    rs.AddNew()
                    rs.Fields("Lever").Value = nLevel
                    rs.Fields("Water").Value = 2
                    rs.Fields("Perfix").Value = Prefix
                    rs.Fields("Type").Value = CInt(Type)
                    rs.Update()
                    sPadStr = Prefix + ".01.00"
                    FindStrN(sPadStr, ".", nLevel + 1, Prefix)
                ElseIf nLevel >= 3 Then
                    rs.AddNew()
                    rs.Fields("Lever").Value = nLevel
                    rs.Fields("Water").Value = 2
                    rs.Fields("Perfix").Value = Prefix
                    rs.Fields("Type").Value = CInt(Type)
                    rs.Update()
                    ' No dot goes before the letter. "ABC.05.07" becomes "ABC.05.07A.00", and
                    ' FindStrN narrows Prefix to "ABC.05.07A".
                    sPadStr = Prefix + "A.00"
                    FindStrN(sPadStr, ".", nLevel + 1, Prefix)
                End If

            Else
                rs.AddNew()
                rs.Fields("Lever").Value = nLevel
                rs.Fields("Water").Value = 2
                rs.Fields("Perfix").Value = Prefix
                rs.Fields("Type").Value = CInt(Type)
                rs.Update()
                ' A leaf code appends only a two-digit serial, and Prefix is left as it came in.
                sPadStr = Prefix + ".01"

            End If
        Else
            If Type.Equals("1") Then
                Dim StrWater As String = CStr(rs.Fields("Water").Value)
                GetDrwValue(StrWater, nLevel, Prefix, Type, sPadStr)
                ' The stored value is the serial used for this code. The counter then advances by
                ' one, except that 50 jumps to 52, so a counter that reaches 50 skips 51.
                If CInt(StrWater) = 50 Then
                    rs.Fields("Water").Value = CInt(StrWater) + 2
                Else
                    rs.Fields("Water").Value = CInt(StrWater) + 1
                End If

                rs.Update()
            Else
                Dim StrWater As String = CStr(rs.Fields("Water").Value)
                GetDrwValue(StrWater, nLevel, Prefix, Type, sPadStr)
                ' Leaf counters advance by one with no skipped value.
                rs.Fields("Water").Value = CInt(StrWater) + 1
                rs.Update()
            End If

        End If
        rs.Close()
        Cnn.Close()
    End Sub
    ''' <summary>
    ''' Cuts a parent code down to the prefix its children extend and writes it ByRef into Prefix.
    ''' nLevel is reduced by one first. A result of 0 returns First, 1 keeps the text before the
    ''' second dot, and any other value keeps the text before the third dot.
    ''' </summary>
    Public Sub TruncatePrefixesLevels(sPadStr As String, nLevel As Integer, ByRef Prefix As String, pathName As String)
        nLevel -= 1
        If nLevel = 1 Then
            Dim num As Integer = InStr(1, sPadStr, ".")
            Dim cont As Integer = 0
            ' The loop counts dots until it reaches the wanted one, leaving num at that dot's
            ' 1-based position. Substring(0, num - 1) then ends just before it: in "ABC.05.07.00"
            ' the second dot is at 7, which gives "ABC.05".
            While num > 0
                cont += 1
                If cont = 2 Then
                    Exit While
                Else
                    num = InStr(num + 1, sPadStr, ".")
                End If
            End While
            Prefix = sPadStr.Substring(0, num - 1)
        ElseIf nLevel = 0 Then

            Prefix = First
        Else
            Dim num As Integer = InStr(1, sPadStr, ".")
            Dim cont As Integer = 0
            While num > 0
                cont += 1
                If cont = 3 Then
                    Exit While
                Else
                    num = InStr(num + 1, sPadStr, ".")
                End If
            End While
            Prefix = sPadStr.Substring(0, num - 1)
        End If
    End Sub
    ''' <summary>
    ''' Formats the stored serial Water into a code under Prefix. For type 1 it also narrows Prefix
    ''' with FindStrN to the new code's prefix, which GetsMaxWater hands back to its caller. At
    ''' level 1, Prefix "ABC" with Water "12" gives "ABC.12.00.00" and a Prefix of "ABC.12".
    ''' </summary>
    Public Sub GetDrwValue(Water As String, nLevel As Integer, ByRef Prefix As String, Type As String, ByRef DrwValue As String)
        DrwValue = ""
        If Type.Equals("1") Then
            If nLevel.Equals(1) Then
                Dim Frist As String = ""
                ZeroFill(Water, Frist, nLevel, Type)
                DrwValue = Prefix + "." + Frist + ".00.00"
                FindStrN(DrwValue, ".", nLevel + 1, Prefix)
            ElseIf nLevel.Equals(2) Then
                Dim sencond As String = ""
                ZeroFill(Water, sencond, nLevel, Type)
                DrwValue = Prefix + "." + sencond + ".00"
                FindStrN(DrwValue, ".", nLevel + 1, Prefix)
            ElseIf nLevel >= 3 Then
                Dim sencond As String = ""
                ZeroFill(Water, sencond, nLevel, Type)
                ' At level 3 and deeper the letter is appended without a dot, so Prefix
                ' "ABC.05.07" with Water "3" gives "ABC.05.07C.00".
                DrwValue = Prefix + sencond + ".00"
                FindStrN(DrwValue, ".", nLevel + 1, Prefix)
            End If
        Else
            Dim sencond As String = ""
            ZeroFill(Water, sencond, nLevel, Type)
            ' Leaf example: Prefix "ABC.05.07" with Water "4" gives "ABC.05.07.04".
            DrwValue = Prefix + "." + sencond
        End If
    End Sub
    ''' <summary>
    ''' 截取数据库中的值然后补0 加A
    ''' </summary>
    ''' <param name="water">需要从数据库中截取的对象</param>
    ''' <param name="SortLineNumber">返回值</param>
    ''' <param name="nLevel">当前层</param>
    ''' <remarks></remarks>
    Public Sub ZeroFill(water As String, ByRef SortLineNumber As String, nLevel As Integer, Type As String)
        ' Turns a serial into its code segment and appends it to SortLineNumber, which callers
        ' pass in empty. Numbers are left-padded to two digits, so "7" becomes "07" and "12" stays
        ' "12". For type 1 at level 3 and deeper, the serial instead picks a letter from
        ' EnglishLetter.
        If Type.Equals("1") Then '1是结构树 末尾不加A
            If nLevel < 3 Then
                If Not water.EndsWith("0") Then
                    Dim WaterLength As Integer = Len(water)
                    Dim Zeros As String = ""
                    Dim i As Object = 0
                    ' The loop adds at most one zero, because i jumps from 0 to 10 after the first
                    ' pass. It runs only when the text is shorter than two characters.
                    While i < 2 - WaterLength
                        Zeros += "0"
                        i += 10
                    End While
                    SortLineNumber = SortLineNumber + Zeros + water
                Else
                    Dim WaterLength As Integer = Len(water)
                    Dim Zeros As String = ""
                    Dim i As Object = 0
                    While i < 2 - WaterLength
                        Zeros += "0"
                        i += 10
                    End While
                    SortLineNumber = SortLineNumber + Zeros + water
                End If
            Else
                ' CInt turns the text into the integer key the table was filled with, so "3"
                ' selects "C".
                SortLineNumber = EnglishLetter(CInt(water))
            End If
        Else '2才是末梢节点
            If Not water.EndsWith("0") Then
                Dim WaterLength As Integer = Len(water)
                Dim Zeros As String = ""
                Dim i As Object = 0
                While i < 2 - WaterLength
                    Zeros += "0"
                    i += 10
                End While
                SortLineNumber = SortLineNumber + Zeros + water
            Else
                Dim WaterLength As Integer = Len(water)
                Dim Zeros As String = ""
                Dim i As Object = 0
                While i < 2 - WaterLength
                    Zeros += "0"
                    i += 10
                End While
                SortLineNumber = SortLineNumber + Zeros + water
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes into Prefix the part of sPadStr before a chosen occurrence of Mark. That is the
    ''' nLevel-th occurrence when nLevel is below 3, and the third occurrence otherwise. With nLevel
    ''' 2, "ABC.01.00.00" gives "ABC.01"; with nLevel 4, "ABC.05.07A.00" gives "ABC.05.07A".
    ''' </summary>
    Public Sub FindStrN(sPadStr As String, Mark As String, nLevel As Integer, ByRef Prefix As String)

        ' Capping at the third dot matters because each deeper level adds a letter inside the
        ' third segment. Level 4 under "ABC.05.07A" yields "ABC.05.07AA.00", whose prefix is
        ' "ABC.05.07AA".
        If nLevel >= 3 Then
            Dim MarkNum = InStr(1, sPadStr, Mark)
            Dim MarkI As Integer = 0
            While MarkNum > 0

                MarkI += 1
                If MarkI = 3 Then

                    Exit While
                Else

                    MarkNum = InStr(MarkNum + 1, sPadStr, Mark)

                End If
            End While

            Prefix = sPadStr.Substring(0, MarkNum - 1)
        Else
            Dim MarkNum = InStr(1, sPadStr, Mark)
            Dim MarkI As Integer = 0
            While MarkNum > 0

                MarkI += 1
                If MarkI = nLevel Then

                    Exit While
                Else

                    MarkNum = InStr(MarkNum + 1, sPadStr, Mark)

                End If
            End While
            Prefix = sPadStr.Substring(0, MarkNum - 1)
        End If

    End Sub


    ''' <summary>
    ''' Runs both numbering passes from level 1 on the active document without any of Button1's
    ''' checks: empty code, document type or UPLOAD_SOFT_TYPE. The locals declared here shadow the
    ''' form fields of the same names, so those fields keep what Load or Button1 set. swFeatMgr is
    ''' the only field assigned here.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim swApp As SldWorks
        Dim swModel As ModelDoc2
        Dim swConfMgr As ConfigurationManager
        Dim swConf As Configuration
        Dim swRootComp As Component2
        Dim swCustPropMgr As CustomPropertyManager
        Dim wasResolved As Boolean

        swApp = CreateObject("SldWorks.Application")
        swModel = swApp.ActiveDoc
        swConfMgr = swModel.ConfigurationManager
        swConf = swConfMgr.ActiveConfiguration
        swRootComp = swConf.GetRootComponent3(True)
        Dim swModelDocExt As ModelDocExtension

        Dim Prefix As String
        Dim Value As String = ""
        Dim ResolvedValue As String = ""
        swModelDocExt = swRootComp.GetModelDoc2.Extension
        swCustPropMgr = swModelDocExt.CustomPropertyManager("")

        swFeatMgr = swModel.FeatureManager
        swCustPropMgr.Get5("物料编码", True, Value, ResolvedValue, wasResolved)
        Prefix = Mid(Value, 1, Value.IndexOf(".")) '获取第一段固定名称  
        First = Prefix
        SLDASMTraverseComponent(swRootComp, 1, Value, Prefix)
        NewTraverseComponent(swRootComp, 1, Prefix, Value)
        MsgBox("创建成功!")
        Me.Close()

    End Sub

    ''' <summary>
    ''' Shared SolidWorks handles, set by Form1_Load and Button1 and read by later calls.
    ''' DrwTraverseComponent opens, activates and closes documents through swApp.
    ''' </summary>
    Private swApp As SldWorks
    Private swModel As ModelDoc2
    Private swAssem As AssemblyDoc
    Private swConfMgr As ConfigurationManager
    Private swConf As Configuration
    Private swRootComp As Component2
    Private FinishTime As Double
    Private swFeatMgr As FeatureManager
    Private TotalTime As Double
    Private ReturnValue As String = ""
End Class
