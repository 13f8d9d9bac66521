' Numbers the active SolidWorks part or assembly and saves it under a file name built from its
' serial number and name. On load the form reads the document's custom properties. Drawings and
' documents that already have a 流水码 value are just saved. Documents whose lifecycle state is 已发布
' are left alone. Any other document gets the next serial from a shared database counter, padded
' with zeros, which the user can confirm or edit. Button1 writes the properties, saves the file
' through a save dialog and renames the document. The SerialNumber field carries the serial
' reserved in Load to the click handler.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports System.Runtime.InteropServices
Imports SolidWorksTools
Imports SolidWorksTools.File
Imports System.IO
Imports System.Data.OleDb
Imports ADODB
Public Class SWFastPreservation
    Public saveLogo As String = ""
    Dim hashTable As Hashtable = New Hashtable()
    Dim hashTable1 As Hashtable = New Hashtable()
    Dim EnglishLetter As Hashtable = New Hashtable()
    Dim MaxComponent As Hashtable = New Hashtable()
    Dim MaxParts As Hashtable = New Hashtable()
    Dim First As String = ""
    Public x As Integer = 1
    Public x1 As Integer = 1
    Dim DingCPrefix As String = ""
    Private password As String = "<password>"

    Private swApp As SldWorks
    Private swModel As ModelDoc2
    Private swAssem As AssemblyDoc
    Private swConfMgr As ConfigurationManager
    Private swConf As Configuration
    Private swRootComp As Component2
    Dim FinishTime As Double
    Private swFeatMgr As FeatureManager
    Dim TotalTime As Double
    Private ReturnValue As String = ""


    ''' <summary>
    ''' Attaches to SolidWorks through COM and fills the form from the active document. If there is
    ''' no active document, the form stays open with empty fields.
    ''' </summary>
    Private Sub SWFastPreservation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        swApp = CreateObject("SldWorks.Application")
        swModel = CType(swApp.ActiveDoc, ModelDoc2)
        If swModel Is Nothing Then
            Exit Sub
        End If
        ' Drawings are only saved and are never numbered.
        If swModel.GetType = swDocumentTypes_e.swDocDRAWING Then
            swModel.Save()
            Me.Close()
            Exit Sub
        End If
        swConfMgr = swModel.ConfigurationManager
        swConf = swConfMgr.ActiveConfiguration
        swRootComp = swConf.GetRootComponent3(True)
        Dim swModelDocExt As ModelDocExtension
        swModelDocExt = swModel.Extension

        Dim DocumentName As String = ""
        Dim DocumentNameP As String = ""
        Dim ControlType As String = ""
        Dim ControlTypeP As String = ""
        Dim ProduceCode As String = ""
        Dim ProduceCodeP As String = ""
        Dim LifecycleState As String = ""
        Dim LifecycleStateP As String = ""
        Dim swCustPropMgr As CustomPropertyManager = swModelDocExt.CustomPropertyManager("")
        swFeatMgr = swModel.FeatureManager

        ' Get File Properties using CustomPropertyManager::Get method
        swCustPropMgr.Get5("名称", True, DocumentName, DocumentNameP, False)
        swCustPropMgr.Get5("制造类型", True, ControlType, ControlTypeP, False)
        swCustPropMgr.Get5("流水码", True, ProduceCode, ProduceCodeP, False)
        swCustPropMgr.Get5("PTC_WM_LIFECYCLE_STATE", True, LifecycleState, LifecycleStateP, False)
        ' A document in this lifecycle state closes the form without being saved or numbered.
        If LifecycleState.Equals("已发布") Then
            Me.Close()
            Exit Sub
        End If

        ' An empty serial marks a document that has never been numbered. Opening the form for it
        ' uses up one counter value, even if the user later cancels.
        If ProduceCode.Equals("") Then
            GetsMaxWater(SerialNumber)
            TextBox1.Text = SerialNumber
            TextBox2.Text = DocumentName
            If ControlType.Equals("") Then
                ' A document with no 制造类型 value gets a default shown in the combo box.
                ComboBox1.Text = "自制件"
            Else
                ComboBox1.Text = ControlType

            End If
            If swModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                Label4.Text = "新名称.SLDASM)"
            Else
                Label4.Text = "新名称.SLDPRT)"
            End If
        Else
            ' The document is already numbered, so it is saved in place under its current name.
            swModel.Save()
            Me.Close()
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' Reads the first row of PureWater, zero-pads its Water value to the row's Digits width into
    ''' sPadStr, and writes Water + 1 back. For example, Water "42" with Digits 5 gives "00042" and
    ''' stores 43. If the table has no rows, sPadStr stays empty.
    ''' </summary>
    Public Sub GetsMaxWater(ByRef sPadStr As String)
        ' ZeroFill appends to its output rather than replacing it, so the output must be cleared
        ' first.
        sPadStr = ""
        Dim sSQL As String

        Dim ConStr As String = "Provider=SQLOLEDB;Persist Security Info=False;Data Source=" + "192.168.55.41" + ";Initial Catalog=OBRIVIO;User ID=" + "sa" + ";Password='" + Trim(password) + "';"
        Dim Conn As New ADODB.Connection
        Dim rst As New ADODB.Recordset
        Conn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A value of 0 for these ADO timeouts means there is no time limit, so a server that
        ' cannot be reached blocks the form.
        Conn.ConnectionTimeout = 0
        Conn.CommandTimeout = 0
        Conn.Open(ConStr)
        If rst.State = ADODB.ObjectStateEnum.adStateOpen Then rst.Close()

        sSQL = "SELECT top 1 * from PureWater "
        rst.Open(sSQL, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        If rst.EOF = False Then
            Dim sWater As String
            Dim iDigits As Integer
            sWater = rst.Fields("Water").Value
            iDigits = rst.Fields("Digits").Value
            ZeroFill(sWater, iDigits, sPadStr)
            ' CInt throws an exception if Water is not numeric.
            rst.Fields("Water").Value = CInt(sWater) + 1
            rst.Update()
        End If
        rst.Close()
        Conn.Close()
    End Sub

    ''' <summary>
    ''' Appends water, preceded by Digits minus its length zeros, to SortLineNumber; both branches
    ''' pad the same way. For example, "7" with Digits 4 gives "0007". If water is already Digits
    ''' long or longer, the loop runs zero times and water is appended unchanged.
    ''' </summary>
    Public Sub ZeroFill(ByVal water As String, ByVal Digits As Integer, ByRef SortLineNumber As String)

        Dim n As Integer
        Dim num As Integer
        num = Len(water)
        If Not Microsoft.VisualBasic.Right(water, 1) = "0" Then
            Dim str As String = ""
            For n = 0 To Digits - num - 1
                str = str & "0"
            Next
            SortLineNumber += str & water

            Return
        End If

        Dim strHead As String = ""
        For n = 0 To Digits - num - 1
            strHead = strHead & "0"
        Next
        SortLineNumber += strHead & water

        Return

    End Sub
    ''' <summary>
    ''' Checks that a name was entered, then reads the active document again, since it may have
    ''' changed while the form was open.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If TextBox2.Text.Equals("") Then
            ErrorProvider1.SetError(TextBox2, "名称不能为空！")
            Exit Sub
        End If
        swModel = CType(swApp.ActiveDoc, ModelDoc2)
        If swModel Is Nothing Then
            Exit Sub
        End If
        If swModel.GetType = swDocumentTypes_e.swDocDRAWING Then
            swModel.Save()
            Me.Close()
            Exit Sub
        End If
        swConfMgr = swModel.ConfigurationManager
        swConf = swConfMgr.ActiveConfiguration
        swRootComp = swConf.GetRootComponent3(True)
        Dim swModelDocExt As ModelDocExtension
        swModelDocExt = swModel.Extension
        Dim Serial As String = TextBox1.Text
        Dim DocumentName As String = TextBox2.Text
        Dim swCustPropMgr As CustomPropertyManager = swModelDocExt.CustomPropertyManager("")
        swFeatMgr = swModel.FeatureManager
        ' Built from the text box contents, so any edits the user made to the serial or name are
        ' included here.
        Dim OldName As String = Serial + "_" + DocumentName

        Dim SaveFileBox As New SaveFileDialog()
        SaveFileBox.Title = "快速保存"


        If swModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            SaveFileBox.FileName = Serial + "_" + DocumentName + ".SLDASM"
            SaveFileBox.Filter = "装配体(*.SLDASM*)|*.SLDASM"
        Else
            SaveFileBox.FileName = Serial + "_" + DocumentName + ".SLDPRT"
            SaveFileBox.Filter = "零件(*.SLDPRT*)|*.SLDPRT"
        End If

        Dim result As DialogResult = SaveFileBox.ShowDialog()

        If (result = System.Windows.Forms.DialogResult.OK) Then
            ' The properties are written before SaveAs so they are stored in the new file.
            ' SerialNumber still holds the serial number taken in Load.
            swCustPropMgr.Add3("流水码", 30, SerialNumber, 0)
            ' In Add3, 30 is the text property type and 0 adds the property only if it does not
            ' already exist.
            swCustPropMgr.Set2("名称", DocumentName)
            swCustPropMgr.Set2("制造类型", ComboBox1.Text)
            Dim msg As Boolean

            Dim errors As Integer
            Dim warnings As Integer
            Dim swExportPdfData As ExportPdfData

            ' Version 0 keeps the current file format and option 1 saves silently. If the save
            ' fails, the form stays open.
            msg = swModelDocExt.SaveAs(SaveFileBox.FileName, 0, 1, swExportPdfData, errors, warnings)
            If Not msg Then Exit Sub
        ElseIf (result = System.Windows.Forms.DialogResult.Cancel) Then
            ' Cancelling leaves the form open with the serial still reserved.
            Exit Sub
        End If
        swModelDocExt = swModel.Extension
        ' Renames the document to the serial and name, without the extension.
        swModelDocExt.RenameDocument(OldName)



        Me.Close()
        Return
    End Sub
    ''' <summary>
    ''' Set in Load and written to 流水码 on save. Edits to TextBox1 change only the file name, not
    ''' this value.
    ''' </summary>
    Dim SerialNumber As String = ""
    Private swModelDocExt As ModelDocExtension
    ''' <summary>
    ''' Closes the form without saving. A serial reserved in Load is not returned to the counter.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()

    End Sub
End Class
