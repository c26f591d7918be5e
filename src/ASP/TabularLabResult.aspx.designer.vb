Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
Public Class emr_tabularlabresult_aspx
    Inherits Global.EMR_TabularLabResult

    Private Shared __initialized As Boolean

    Private Shared __stringResource As Object

    Private Shared __fileDependencies As Object

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''divLoadMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress

    '''<summary>
    '''divtitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divtitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TxtFromDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TxtFromDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''TxttoDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TxttoDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''ChkAllresult control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChkAllresult As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''hdnPdcodeFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPdcodeFilter As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnPddescFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPddescFilter As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''BtnShow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnShow As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''DivTable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivTable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UpdatePanel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''TabularView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabularView As Global.System.Web.UI.HtmlControls.HtmlForm

    <DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/EMR/TabularLabResult.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies(1) As String
            dependencies(0) = "~/EMR/TabularLabResult.aspx"
            dependencies(1) = "~/EMR/TabularLabResult.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <DebuggerNonUserCode()>
    Private Function __BuildControlScriptManager1() As ScriptManager
        Dim ctrl As ScriptManager = New ScriptManager()
        ScriptManager1 = ctrl
        ctrl.ID = "ScriptManager1"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control2(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div class=""divLoadStatus"">" & vbCrLf & "                Processing.. Please Wait...</div>" & vbCrLf & "        "))
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControldivLoadMessage() As UpdateProgress
        Dim ctrl As UpdateProgress = New UpdateProgress()
        divLoadMessage = ctrl
        ctrl.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control2))
        ctrl.ID = "divLoadMessage"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControldivtitle() As HtmlGenericControl
        Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
        divtitle = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "TitleDisplay")
        ctrl.ID = "divtitle"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    Tabular lab Result View" & vbCrLf & "                "))
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlTxtFromDate() As HtmlInputText
        Dim ctrl As HtmlInputText = New HtmlInputText()
        TxtFromDate = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "TxtFromDate"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 80px; display: inline")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlTxttoDate() As HtmlInputText
        Dim ctrl As HtmlInputText = New HtmlInputText()
        TxttoDate = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "TxttoDate"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 80px; display: inline;")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlChkAllresult() As HtmlInputCheckBox
        Dim ctrl As HtmlInputCheckBox = New HtmlInputCheckBox()
        ChkAllresult = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "checkbox")
        ctrl.ID = "ChkAllresult"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlhdnPdcodeFilter() As HtmlInputHidden
        Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
        hdnPdcodeFilter = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnPdcodeFilter"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlhdnPddescFilter() As HtmlInputHidden
        Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
        hdnPddescFilter = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnPddescFilter"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlBtnShow() As HtmlInputButton
        Dim ctrl As HtmlInputButton = New HtmlInputButton()
        BtnShow = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
        ctrl.ID = "BtnShow"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 75px; bottom: -1px")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "NewButton")
        ctrl.Value = "Show"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlDivTable() As HtmlGenericControl
        Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
        DivTable = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "DivTable"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "height: 100px; width: 100%; padding-top: 16px; box-sizing: border-box;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control3(ByVal __ctrl As Control)
        Dim titleDiv As HtmlGenericControl
        Dim fromDate As HtmlInputText, toDate As HtmlInputText
        Dim allResult As HtmlInputCheckBox
        Dim codeFilter As HtmlInputHidden, descFilter As HtmlInputHidden
        Dim showButton As HtmlInputButton
        Dim tableDiv As HtmlGenericControl
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
        titleDiv = __BuildControldivtitle()
        parser.AddParsedSubObject(titleDiv)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 545, True))
        fromDate = __BuildControlTxtFromDate()
        parser.AddParsedSubObject(fromDate)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(545, 291, True))
        toDate = __BuildControlTxttoDate()
        parser.AddParsedSubObject(toDate)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf & "                            <td style=""width:8%;"">" & vbCrLf & "                                "))
        allResult = __BuildControlChkAllresult()
        parser.AddParsedSubObject(allResult)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(836, 590, True))
        codeFilter = __BuildControlhdnPdcodeFilter()
        parser.AddParsedSubObject(codeFilter)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                "))
        descFilter = __BuildControlhdnPddescFilter()
        parser.AddParsedSubObject(descFilter)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf & "                            <td style=""width: 80px"">" & vbCrLf & "                                "))
        showButton = __BuildControlBtnShow()
        parser.AddParsedSubObject(showButton)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1426, 826, True))
        tableDiv = __BuildControlDivTable()
        parser.AddParsedSubObject(tableDiv)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2252, 640, True))
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControlUpdatePanel1() As UpdatePanel
        Dim ctrl As UpdatePanel = New UpdatePanel()
        UpdatePanel1 = ctrl
        ctrl.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control3))
        ctrl.ID = "UpdatePanel1"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlTabularView() As HtmlForm
        Dim ctrl As HtmlForm = New HtmlForm()
        TabularView = ctrl
        ctrl.ID = "TabularView"
        Dim scriptManager As ScriptManager
        Dim progress As UpdateProgress
        Dim panel As UpdatePanel
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        scriptManager = __BuildControlScriptManager1()
        parser.AddParsedSubObject(scriptManager)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        progress = __BuildControldivLoadMessage()
        parser.AddParsedSubObject(progress)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div id=""SummaryDiv"" style=""height: 537px; width: 100%; padding: 5px; margin-top: 1px;" & vbCrLf & "        box-sizing: border-box;"">" & vbCrLf & "        "))
        panel = __BuildControlUpdatePanel1()
        parser.AddParsedSubObject(panel)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As emr_tabularlabresult_aspx)
        InitializeCulture()
        Dim form As HtmlForm = __BuildControlTabularView()
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(form)
        __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __Render__control1))
    End Sub

    Private Sub __Render__control1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
        Me.WriteUTF8ResourceString(__w, 2892, 1372, True)
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Request("Popup")))
        Me.WriteUTF8ResourceString(__w, 4264, 4706, True)
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Request("pt_no")))
        Me.WriteUTF8ResourceString(__w, 8970, 1586, True)
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Request("pt_no")))
        __w.Write("';" & vbCrLf & "                statusData.ViewedDocode = '")
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Request("DoCode")))
        Me.WriteUTF8ResourceString(__w, 10556, 885, True)
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Request("Pd_Code")))
        Me.WriteUTF8ResourceString(__w, 11441, 2109, True)
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Request("Pd_Code")))
        Me.WriteUTF8ResourceString(__w, 13550, 752, True)
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Request("DoCode")))
        __w.Write("' + ""&searchval="" + escape(sCurWord.toUpperCase()) + ""&HoCode="" + '")
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Global.System.Convert.ToString(Session("HoCode"))))
        Me.WriteUTF8ResourceString(__w, 14302, 1086, True)
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Request("Pd_Code")))
        Me.WriteUTF8ResourceString(__w, 15388, 2011, True)
        __w.Write(Global.System.Web.HttpUtility.JavaScriptStringEncode(Request("pt_no")))
        Me.WriteUTF8ResourceString(__w, 17399, 3089, True)
        parameterContainer.Controls(0).RenderControl(__w)
        __w.Write(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        Me.Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return 1275234711
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
