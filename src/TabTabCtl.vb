' Property panel for a tab-control object: it loads the settings of an OBJTabCtl model into text
' boxes, combos, radio buttons, checkboxes and color pickers, and writes each user edit back. Most
' edits follow one path: push an undo snapshot of the kernel object, change one model field, then
' call UpdatePreview, which regenerates the control and notifies the kernel. Handlers stay silent
' until Init has run, because the m_blnInitDone flag is only set after FillTabCtlTab has loaded
' the values. Tabs are child canvas objects of the kernel object, matched by position to the
' model's tabs list, and the list box and the add, remove and move buttons keep both in step.
Imports System.Resources
Imports System.Drawing
Imports System.Windows.Forms
Imports LMUtilRes11
Imports LMWebCreatorKernelRes11.Util

Public Class TabTabCtl
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' Kernel-side wrapper of the edited object; undo snapshots, child lookups and property-change
  ''' notices all go through it.
  ''' </summary>
  Public m_objwrp As LMHypKernelWrp11.CLMObject
  ''' <summary>
  ''' Managed model whose fields the controls read and write; ReGenerate on it rebuilds the rendered
  ''' control.
  ''' </summary>
  Public m_tabctl As OBJTabCtl
  Public m_kernel As LMHypKernelWrp11.CLMKernel
  ''' <summary>
  ''' Maps a kernel object name to its managed object, so the panel can reach a tab's canvas and set
  ''' its title and background.
  ''' </summary>
  Public m_kernelmanage As New KernManage.CKernelManage

  ''' <summary>
  ''' False while controls are being filled, so their change events do not push undo entries or
  ''' write back values that were just read.
  ''' </summary>
  Private m_blnInitDone As Boolean = False
  Public OpenFile As New LMWebCreatorKernelRes11.ClassOpenFile
  Public lang As String
  Public slang As String

  ''' <summary>
  ''' Localized strings such as the default tab title are read from the "LMTabCtl.strings" resources
  ''' in this control's own assembly.
  ''' </summary>
  Private ResMan As ResourceManager = New ResourceManager("LMTabCtl.strings", Me.GetType().Assembly)
  Private KernelUtil As New LMWebCreatorKernelRes11.Util

  ''' <summary>
  ''' Index passed to GetDeviceCaps to ask for the screen's logical pixels per inch vertically, used
  ''' to convert between LOGFONT heights and point sizes.
  ''' </summary>
  Private Const LOGPIXELSY As Integer = 90

#Region " Windows Form Designer generated code "

  ''' <summary>
  ''' The kernel's language tag is split on "-" into lang and slang, e.g. "en-US" gives "en" and
  ''' "US"; element 1 is read unconditionally, so the tag needs a hyphen.
  ''' </summary>
  Public Sub New(ByVal objmanage As OBJTabCtl, ByVal obj As LMHypKernelWrp11.CLMObject)
    MyBase.New()
    m_tabctl = objmanage
    m_objwrp = obj

    m_objwrp.GetKernel(m_kernel)
    Dim languagewhole As String
    m_kernel.GetAppliactionLanguage(languagewhole)
    Dim languagearray As String() = languagewhole.Split(New Char() {"-"c}) 'ex: en-US, fr-FR
    Me.lang = languagearray(0)
    Me.slang = languagearray(1)
    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    LMWebCreatorKernelRes11.VBHelpers.LMInitControls(Me.Controls, m_kernel)

    ' The installed font list is shared by all instances and is gathered only by the first
    ' constructor while it is empty; later panels reuse it.
    If s_fonts.Count = 0 Then
      Dim fc As New System.Drawing.Text.InstalledFontCollection()

      ' Obtain array of FontFamily objects.
      Dim ff As FontFamily() = fc.Families
      For Each font As FontFamily In ff
        s_fonts.Add(font.Name)
      Next
    End If

    ' Layout is suspended while the shared font names are added to the combo.
    cboFontFace.SuspendLayout()
    For Each sFont As String In s_fonts
      cboFontFace.Items.Add(sFont)
    Next
    cboFontFace.ResumeLayout()
  End Sub

  ''' <summary>
  ''' Runs once per bound object: color pickers get the kernel, the controls are filled, and only
  ''' then is the flag set, so the closing UpdatePreview is the first call that actually
  ''' regenerates.
  ''' </summary>
  Public Sub Init()
    If m_blnInitDone Then Return
    Me.OpenFile.m_kernel = m_kernel

    Me.UcLibBorderColor.Init(m_kernel)
    Me.UcLibShadowColor.Init(m_kernel)
    Me.UcLibBodyGradientColor1.Init(m_kernel)
    Me.UcLibBodyGradientColor2.Init(m_kernel)
    Me.UcLibHeaderGradientColor1.Init(m_kernel)
    Me.UcLibHeaderGradientColor2.Init(m_kernel)
    Me.UcLibHoverGradientColor1.Init(m_kernel)
    Me.UcLibHoverGradientColor2.Init(m_kernel)
    Me.UCLibFontColor.Init(m_kernel)
    FillTabCtlTab()
    m_blnInitDone = True

    UpdatePreview()
  End Sub

  ''' <summary>
  ''' Rebinds the panel to another model and kernel object; clearing the flag first makes Init
  ''' reload every control instead of returning early.
  ''' </summary>
  Public Sub Reset(ByVal objmanage As OBJTabCtl, ByVal obj As LMHypKernelWrp11.CLMObject)
    m_blnInitDone = False
    m_tabctl = objmanage
    m_objwrp = obj
    Init()
  End Sub

  ''' <summary>
  ''' Copies every model field into its control while m_blnInitDone is still false, so the change
  ''' events these assignments raise return without effect.
  ''' </summary>
  Private Sub FillTabCtlTab()
    refreshLbxSelectTab()
    txtCornerRoundness.Text = m_tabctl.m_ShapeRoundness
    txtBorderThickness.Text = m_tabctl.m_BorderThickness
    UcLibBorderColor.Couleur = m_tabctl.m_BorderColor
    UcLibShadowColor.Couleur = m_tabctl.m_ShadowColor
    UcLibBodyGradientColor1.Couleur = m_tabctl.m_BodyGradientColor1
    UcLibBodyGradientColor2.Couleur = m_tabctl.m_BodyGradientColor2
    txtLightAngle.Text = m_tabctl.m_LightAngle
    txtElevation.Text = m_tabctl.m_Elevation
    txtShadowBlur.Text = m_tabctl.m_ShadowBlur
    cbBodyGradientStyle.SelectedIndex = m_tabctl.m_BodyGradientStyle
    txtHeaderHeight.Text = m_tabctl.m_HeaderHeight
    cbHeaderGradientStyle.SelectedIndex = m_tabctl.m_HeaderGradientStyle
    UcLibHeaderGradientColor1.Couleur = m_tabctl.m_HeaderGradientColor1
    UcLibHeaderGradientColor2.Couleur = m_tabctl.m_HeaderGradientColor2
    cbHoverGradientStyle.SelectedIndex = m_tabctl.m_HoverGradientStyle
    UcLibHoverGradientColor1.Couleur = m_tabctl.m_HoverGradientColor1
    UcLibHoverGradientColor2.Couleur = m_tabctl.m_HoverGradientColor2

    txtCornerRoundness.Enabled = True
    LabelRoundess.Enabled = txtCornerRoundness.Enabled
    ' Alignment codes 0, 1 and 2 select left, center and right; other codes leave the radio
    ' buttons as they were.
    Select Case m_tabctl.m_butAlign
      Case 0
        radAlignLeft.Checked = True
      Case 1
        radAlignCenter.Checked = True
      Case 2
        radAlignRight.Checked = True
    End Select
    Select Case m_tabctl.m_butSizing
      Case 0
        radEven.Checked = True
      Case 1
        radRelative.Checked = True
    End Select
    cboFontFace.Text = m_tabctl.m_logfont.lfFaceName

    ' A device context for the whole screen (window handle zero) is taken just long enough to read
    ' its vertical DPI, then released.
    Dim dpiY As Integer
    Dim hDC As IntPtr = GetDC(New IntPtr(0))
    dpiY = GetDeviceCaps(hDC, LOGPIXELSY)
    ReleaseDC(New IntPtr(0), hDC)
    ' LOGFONT heights are negative pixel sizes; at 96 DPI, lfHeight -16 gives 16*72/96 = 12
    ' points, and -15 gives 11.25, which the next line truncates down to 11 by removing 11.25 Mod
    ' 0.5 = 0.25.
    Dim newPointSize As Double = -((m_tabctl.m_logfont.lfHeight * 72) / dpiY)
    newPointSize -= newPointSize Mod 0.5
    cboFontSize.Text = newPointSize

    ' Bold is shown only for a weight of exactly 700; a weight of 600, for example, leaves the box
    ' unchecked.
    chkBold.Checked = (m_tabctl.m_logfont.lfWeight = FW_BOLD)
    chkItalic.Checked = (m_tabctl.m_logfont.lfItalic <> 0)
    chkUnderline.Checked = (m_tabctl.m_logfont.lfUnderline <> 0)
    UCLibFontColor.Couleur = m_tabctl.m_fontColor

    ' Scrolling settings map to combo positions 0 to 4; any unrecognized stored value is displayed
    ' as position 1, the same as settingNo.
    Select Case m_tabctl.m_scrolling
      Case OBJTabCtl.settingYes
        ComboSrolling.SelectedIndex = 0
      Case OBJTabCtl.settingNo
        ComboSrolling.SelectedIndex = 1
      Case OBJTabCtl.settingAutoH
        ComboSrolling.SelectedIndex = 2
      Case OBJTabCtl.settingAutoV
        ComboSrolling.SelectedIndex = 3
      Case OBJTabCtl.settingAutoB
        ComboSrolling.SelectedIndex = 4
      Case Else
        ComboSrolling.SelectedIndex = 1
    End Select

  End Sub

  ''' <summary>
  ''' Does nothing before Init finishes; otherwise it rebuilds the control from the model and tells
  ''' the kernel the object's properties changed.
  ''' </summary>
  Private Sub UpdatePreview()
    If Not m_blnInitDone Then Return
    m_tabctl.ReGenerate()
    m_kernel.ReflectPropertyChange(m_objwrp.objectname)
  End Sub

  ''' <summary>
  ''' Enter commits through the same path as leaving the box; Escape restores the model's value and
  ''' puts the caret at the end. The other numeric boxes below follow this pattern.
  ''' </summary>
  Private Sub txtCornerRoundness_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCornerRoundness.KeyUp
    If e.KeyCode = Keys.Enter Then
      txtCornerRoundness_LostFocus(Nothing, Nothing)
    End If
    If e.KeyCode = Keys.Escape Then
      txtCornerRoundness.Text = m_tabctl.m_ShapeRoundness
      txtCornerRoundness.SelectionStart = txtCornerRoundness.Text.Length
    End If
  End Sub

  ''' <summary>
  ''' Undo is recorded only when the parsed value differs. Text that CInt cannot convert throws and
  ''' is swallowed, leaving the model unchanged and the typed text in place; "12.5" rounds to even,
  ''' giving 12.
  ''' </summary>
  Private Sub txtCornerRoundness_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCornerRoundness.LostFocus
    Try
      If (Not (m_tabctl.m_ShapeRoundness = CInt(txtCornerRoundness.Text))) Then
        m_kernel.PushUndoModifyObject(m_objwrp, False)
        m_tabctl.m_ShapeRoundness = CInt(txtCornerRoundness.Text)
        UpdatePreview()
      End If

    Catch
    End Try
  End Sub

  Private Sub txtBorderThickness_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBorderThickness.KeyUp
    If e.KeyCode = Keys.Enter Then
      txtBorderThickness_LostFocus(Nothing, Nothing)
    End If
    If e.KeyCode = Keys.Escape Then
      txtBorderThickness.Text = m_tabctl.m_BorderThickness
      txtBorderThickness.SelectionStart = txtBorderThickness.Text.Length
    End If
  End Sub

  Private Sub txtBorderThickness_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBorderThickness.LostFocus
    Try
      If (Not (m_tabctl.m_BorderThickness = CInt(txtBorderThickness.Text))) Then
        m_kernel.PushUndoModifyObject(m_objwrp, False)
        m_tabctl.m_BorderThickness = CInt(txtBorderThickness.Text)
        UpdatePreview()
      End If

    Catch
    End Try
  End Sub

  Private Sub txtLightAngle_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLightAngle.KeyUp
    If e.KeyCode = Keys.Enter Then
      txtLightAngle_LostFocus(Nothing, Nothing)
    End If
    If e.KeyCode = Keys.Escape Then
      txtLightAngle.Text = m_tabctl.m_LightAngle
      txtLightAngle.SelectionStart = txtLightAngle.Text.Length
    End If
  End Sub

  Private Sub txtLightAngle_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLightAngle.LostFocus
    Try
      If (Not (m_tabctl.m_LightAngle = CInt(txtLightAngle.Text))) Then
        m_kernel.PushUndoModifyObject(m_objwrp, False)
        m_tabctl.m_LightAngle = CInt(txtLightAngle.Text)
        UpdatePreview()
      End If

    Catch
    End Try
  End Sub

  Private Sub txtElevation_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtElevation.KeyUp
    If e.KeyCode = Keys.Enter Then
      txtElevation_LostFocus(Nothing, Nothing)
    End If
    If e.KeyCode = Keys.Escape Then
      txtElevation.Text = m_tabctl.m_Elevation
      txtElevation.SelectionStart = txtElevation.Text.Length
    End If
  End Sub

  Private Sub txtElevation_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtElevation.LostFocus
    Try
      If (Not (m_tabctl.m_Elevation = CInt(txtElevation.Text))) Then
        m_kernel.PushUndoModifyObject(m_objwrp, False)
        m_tabctl.m_Elevation = CInt(txtElevation.Text)
        UpdatePreview()
      End If

    Catch
    End Try
  End Sub

  Private Sub txtShadowBlur_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtShadowBlur.KeyUp
    If e.KeyCode = Keys.Enter Then
      txtShadowBlur_LostFocus(Nothing, Nothing)
    End If
    If e.KeyCode = Keys.Escape Then
      txtShadowBlur.Text = m_tabctl.m_ShadowBlur
      txtShadowBlur.SelectionStart = txtShadowBlur.Text.Length
    End If
  End Sub

  Private Sub txtShadowBlur_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShadowBlur.LostFocus
    Try
      If (Not (m_tabctl.m_ShadowBlur = CInt(txtShadowBlur.Text))) Then
        m_kernel.PushUndoModifyObject(m_objwrp, False)
        m_tabctl.m_ShadowBlur = CInt(txtShadowBlur.Text)
        UpdatePreview()
      End If

    Catch
    End Try
  End Sub

  Private Sub txtHeaderHeight_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHeaderHeight.KeyUp
    If e.KeyCode = Keys.Enter Then
      txtHeaderHeight_LostFocus(Nothing, Nothing)
    End If
    If e.KeyCode = Keys.Escape Then
      txtHeaderHeight.Text = m_tabctl.m_HeaderHeight
      txtHeaderHeight.SelectionStart = txtHeaderHeight.Text.Length
    End If
  End Sub

  Private Sub txtHeaderHeight_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHeaderHeight.LostFocus
    Try
      If (Not (m_tabctl.m_HeaderHeight = CInt(txtHeaderHeight.Text))) Then
        m_kernel.PushUndoModifyObject(m_objwrp, False)
        m_tabctl.m_HeaderHeight = CInt(txtHeaderHeight.Text)
        UpdatePreview()
      End If

    Catch
    End Try
  End Sub

  ''' <summary>
  ''' The combo's index is stored directly as the gradient style code, so the item order in the
  ''' combo must match the model's codes.
  ''' </summary>
  Private Sub cbBodyGradientStyle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbBodyGradientStyle.SelectedIndexChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_BodyGradientStyle = cbBodyGradientStyle.SelectedIndex
    UpdatePreview()
  End Sub

  Private Sub cbHeaderGradientStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbHeaderGradientStyle.SelectedIndexChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_HeaderGradientStyle = cbHeaderGradientStyle.SelectedIndex
    UpdatePreview()
  End Sub

  Private Sub cbHoverGradientStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbHoverGradientStyle.SelectedIndexChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_HoverGradientStyle = cbHoverGradientStyle.SelectedIndex
    UpdatePreview()
  End Sub

  ''' <summary>
  ''' Each color picker raises SettingChanged; its Couleur value is copied into the matching model
  ''' field after an undo snapshot.
  ''' </summary>
  Private Sub UcLibBorderColor_SettingChanged() Handles UcLibBorderColor.SettingChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_BorderColor = UcLibBorderColor.Couleur
    UpdatePreview()
  End Sub

  Private Sub UcLibShadowColor_SettingChanged() Handles UcLibShadowColor.SettingChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_ShadowColor = UcLibShadowColor.Couleur
    UpdatePreview()
  End Sub

  Private Sub UcLibBodyGradientColor1_SettingChanged() Handles UcLibBodyGradientColor1.SettingChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_BodyGradientColor1 = UcLibBodyGradientColor1.Couleur
    UpdatePreview()
  End Sub

  Private Sub UcLibBodyGradientColor2_SettingChanged() Handles UcLibBodyGradientColor2.SettingChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_BodyGradientColor2 = UcLibBodyGradientColor2.Couleur
    UpdatePreview()
  End Sub

  Private Sub UcLibHeaderGradientColor1_SettingChanged() Handles UcLibHeaderGradientColor1.SettingChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_HeaderGradientColor1 = UcLibHeaderGradientColor1.Couleur
    UpdatePreview()
  End Sub

  Private Sub UcLibHeaderGradientColor2_SettingChanged() Handles UcLibHeaderGradientColor2.SettingChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_HeaderGradientColor2 = UcLibHeaderGradientColor2.Couleur
    UpdatePreview()
  End Sub

  Private Sub UcLibHoverGradientColor1_SettingChanged() Handles UcLibHoverGradientColor1.SettingChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_HoverGradientColor1 = UcLibHoverGradientColor1.Couleur
    UpdatePreview()
  End Sub

  Private Sub UcLibHoverGradientColor2_SettingChanged() Handles UcLibHoverGradientColor2.SettingChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_HoverGradientColor2 = UcLibHoverGradientColor2.Couleur
    UpdatePreview()
  End Sub

  ''' <summary>
  ''' Rebuilds the list as "name  -  title", pairing the i-th child object with the i-th model tab,
  ''' so both must stay in the same order. The selection becomes the last child reporting
  ''' IsEditVisible, or -1 if none do.
  ''' </summary>
  Private Sub refreshLbxSelectTab()
    ListBox1.Items.Clear()
    Dim selecti As Integer = -1
    Dim childs As String()
    m_objwrp.GetChildsName(childs)
    For i As Integer = 0 To childs.Length - 1
      Dim name As String = childs(i)
      Dim title As String = m_tabctl.tabs(i).title
      ListBox1.Items.Add(name & "  -  " & title)
      Dim child As LMHypKernelWrp11.CLMObject
      m_kernel.GetObjectFromName(name, child)
      If child.IsEditVisible Then
        selecti = i
      End If
    Next
    ListBox1.SelectedIndex = selecti
    ' Remove and both move buttons need at least two tabs, so the last remaining tab can never be
    ' removed from here.
    Me.butRemove.Enabled = ListBox1.Items.Count > 1
    Me.butUp.Enabled = ListBox1.Items.Count > 1
    Me.butDown.Enabled = ListBox1.Items.Count > 1
  End Sub

  ''' <summary>
  ''' The whole add is grouped between one undo mark begin and end; if the kernel fails to create
  ''' the canvas, the mark is closed before returning.
  ''' </summary>
  Private Sub butAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAdd.Click

    Dim objname As String
    Dim obj As LMHypKernelWrp11.CLMObject
    Dim title As String
    Dim canvas As LMCanvas.OBJCanvas
    Dim tab As CTab

    m_kernel.UndoPropertyMarkBegin(False)
    m_kernel.PushUndoModifyObject(m_objwrp, False)

    objname = m_kernel.AddObjectNoDlgDim0("LMCanvas")
    m_kernel.GetObjectFromName(objname, obj)
    If obj Is Nothing Then
      m_kernel.UndoPropertyMarkEnd(False)
      Return
    End If
    'object has been created correctly
    'adds it "logically" to the owner
    m_objwrp.AddChild(objname)
    title = ResMan.GetString("RES_SECTION")

    canvas = CType(m_kernelmanage.GetManageObjectFromName(m_kernel, objname), LMCanvas.OBJCanvas)
    ' New tab canvases get a fixed background color string rather than the canvas default.
    canvas.m_BackgroundColor1 = "ARGB:00FFFFFF"

    canvas.m_Title = title
    txtTitle.Text = title

    ListBox1.Items.Add(objname & "  -  " & title)

    tab = New CTab
    tab.title = title
    ' The model's tab entry is appended last, so it lines up with the child just added at the end.
    m_tabctl.tabs.Add(tab)

    ' The refresh clears and rebuilds the list, replacing the item added just above and
    ' recomputing the selection.
    refreshLbxSelectTab()
    m_kernel.RaiseEventObjectMoved(-1)

    ' The new canvas is locked, and selection then moves back to the tab-control object itself.
    obj.Lock = True
    'selects this object
    m_kernel.SelectObjectByName(m_objwrp.objectname)

    m_kernel.UndoPropertyMarkEnd(False)
    ' ReGenerate is called directly instead of UpdatePreview, so no ReflectPropertyChange is sent
    ' here.
    m_tabctl.ReGenerate()
  End Sub
  ''' <summary>
  ''' Removes the selected tab: its model entry, then its canvas, which is unlocked under its own
  ''' undo snapshot so the kernel can delete it, all inside one undo mark.
  ''' </summary>
  Private Sub butRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRemove.Click
    Dim tabname As String
    Dim tabi As Integer
    Dim tabObj As LMHypKernelWrp11.CLMObject
    If Not m_blnInitDone Then Return
    m_kernel.UndoPropertyMarkBegin(False)
    m_kernel.PushUndoModifyObject(m_objwrp, False)

    tabname = m_tabctl.getSelectedTabName()
    tabi = m_tabctl.getSelectedTabIndex()
    m_tabctl.tabs.RemoveAt(tabi)
    txtTitle.Text = ""

    m_kernel.UnSelectAll()
    m_kernel.GetObjectFromName(tabname, tabObj)
    m_kernel.PushUndoModifyObject(tabObj, False)
    tabObj.Lock = False
    m_kernel.SelectObjectByName(m_tabctl.getSelectedTabName())
    m_kernel.DeleteSelectObjets()
    Dim childs As String()
    m_objwrp.GetChildsName(childs)
    Dim selecti As Integer = ListBox1.SelectedIndex
    ' If the removed tab was the last in the list, its predecessor is selected; otherwise the tab
    ' that moved into its slot is, e.g. removing index 2 of 3 selects index 1.
    If selecti = ListBox1.Items.Count - 1 Then
      selecti -= 1
    End If
    If selecti > -1 Then
      m_tabctl.selectTab(childs(selecti))
    End If
    refreshLbxSelectTab()
    ' Kernel selection returns to the tab-control object so the panel stays on its properties.
    m_kernel.SelectObjectByName(m_tabctl.ObjectName)
    m_kernel.RaiseEventObjectMoved(-1)
    m_kernel.UndoPropertyMarkEnd(False)

    m_tabctl.ReGenerate()
  End Sub
  ''' <summary>
  ''' Moves the selected tab one place earlier; the model entry is replaced by a new CTab given only
  ''' the old title, and the child object's z-order is raised to match.
  ''' </summary>
  Private Sub butUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butUp.Click
    If ListBox1.SelectedIndex = 0 Then
      Return
    End If
    Dim i As Integer = m_tabctl.getSelectedTabIndex()
    Dim title As String = m_tabctl.tabs(i).title
    m_tabctl.tabs.RemoveAt(i)
    Dim tab As CTab = New CTab
    tab.title = title
    m_tabctl.tabs.Insert(i - 1, tab)
    Dim objname As String = m_tabctl.getSelectedTabName()
    m_kernel.ZorderUP(objname)
    UpdatePreview()

    refreshLbxSelectTab()
    m_kernel.RaiseEventObjectMoved(-1)
  End Sub
  ''' <summary>
  ''' Mirror of butUp_Click: one place later, with the z-order lowered; the last item cannot move
  ''' down.
  ''' </summary>
  Private Sub butDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDown.Click
    If ListBox1.SelectedIndex = ListBox1.Items.Count - 1 Then
      Return
    End If

    Dim i As Integer = m_tabctl.getSelectedTabIndex()
    Dim title As String = m_tabctl.tabs(i).title
    m_tabctl.tabs.RemoveAt(i)
    Dim tab As CTab = New CTab
    tab.title = title
    m_tabctl.tabs.Insert(i + 1, tab)
    Dim objname As String = m_tabctl.getSelectedTabName()
    m_kernel.ZorderDOWN(objname)
    UpdatePreview()

    refreshLbxSelectTab()
    m_kernel.RaiseEventObjectMoved(-1)
  End Sub

  Private Sub ComboSrolling_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSrolling.SelectedIndexChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    ' Inverse of the mapping in FillTabCtlTab; an index outside 0 to 4 leaves the stored setting
    ' unchanged.
    Select Case ComboSrolling.SelectedIndex
      Case 0
        m_tabctl.m_scrolling = OBJTabCtl.settingYes
      Case 1
        m_tabctl.m_scrolling = OBJTabCtl.settingNo
      Case 2
        m_tabctl.m_scrolling = OBJTabCtl.settingAutoH
      Case 3
        m_tabctl.m_scrolling = OBJTabCtl.settingAutoV
      Case 4
        m_tabctl.m_scrolling = OBJTabCtl.settingAutoB
    End Select
    UpdatePreview()
  End Sub
  ''' <summary>
  ''' CheckedChanged fires for both the radio being cleared and the one being set; only the one that
  ''' becomes checked records undo and writes, though both call UpdatePreview.
  ''' </summary>
  Private Sub radAlignLeft_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radAlignLeft.CheckedChanged
    If Not m_blnInitDone Then Return
    If radAlignLeft.Checked Then
      m_kernel.PushUndoModifyObject(m_objwrp, False)
      m_tabctl.m_butAlign = 0
    End If
    UpdatePreview()
  End Sub
  Private Sub radAlignCenter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radAlignCenter.CheckedChanged
    If Not m_blnInitDone Then Return
    If radAlignCenter.Checked Then
      m_kernel.PushUndoModifyObject(m_objwrp, False)
      m_tabctl.m_butAlign = 1
    End If
    UpdatePreview()
  End Sub
  Private Sub radAlignRight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radAlignRight.CheckedChanged
    If Not m_blnInitDone Then Return
    If radAlignRight.Checked Then
      m_kernel.PushUndoModifyObject(m_objwrp, False)
      m_tabctl.m_butAlign = 2
    End If
    UpdatePreview()
  End Sub
  Private Sub radEven_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radEven.CheckedChanged
    If Not m_blnInitDone Then Return
    If radEven.Checked Then
      m_kernel.PushUndoModifyObject(m_objwrp, False)
      m_tabctl.m_butSizing = 0
    End If
    UpdatePreview()
  End Sub
  Private Sub radRelative_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radRelative.CheckedChanged
    If Not m_blnInitDone Then Return
    If radRelative.Checked Then
      m_kernel.PushUndoModifyObject(m_objwrp, False)
      m_tabctl.m_butSizing = 1
    End If
    UpdatePreview()
  End Sub

#End Region


  Private Sub cboFontFace_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFontFace.SelectedIndexChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_logfont.lfFaceName = cboFontFace.Text
    UpdatePreview()
  End Sub

  ''' <summary>
  ''' The reverse of the conversion in FillTabCtlTab: at 96 DPI, 12 points gives lfHeight -16 and 11
  ''' points gives -14.67, which CInt rounds to -15. Non-numeric text makes CDbl throw.
  ''' </summary>
  Private Sub cboFontSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFontSize.SelectedIndexChanged
    If Not m_blnInitDone Then Return
    Dim dpiY As Integer
    Dim hDC As IntPtr = GetDC(New IntPtr(0))
    dpiY = GetDeviceCaps(hDC, LOGPIXELSY)
    ReleaseDC(New IntPtr(0), hDC)

    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_logfont.lfHeight = CInt(-(CDbl(cboFontSize.Text) * dpiY / 72))
    UpdatePreview()
  End Sub

  ''' <summary>
  ''' Standard LOGFONT weights for normal and bold text.
  ''' </summary>
  Const FW_NORMAL As Integer = 400
  Const FW_BOLD As Integer = 700

  Private Sub chkBold_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBold.CheckedChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    If chkBold.Checked = True Then
      m_tabctl.m_logfont.lfWeight = FW_BOLD
    Else
      m_tabctl.m_logfont.lfWeight = FW_NORMAL
    End If
    UpdatePreview()
  End Sub

  Private Sub chkUnderline_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUnderline.CheckedChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    If chkUnderline.Checked = True Then
      m_tabctl.m_logfont.lfUnderline = 1
    Else
      m_tabctl.m_logfont.lfUnderline = 0
    End If
    UpdatePreview()
  End Sub

  Private Sub chkItalic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkItalic.CheckedChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    If chkItalic.Checked = True Then
      m_tabctl.m_logfont.lfItalic = 1
    Else
      m_tabctl.m_logfont.lfItalic = 0
    End If
    UpdatePreview()
  End Sub

  Private Sub UCLibFontColor_SettingChanged() Handles UCLibFontColor.SettingChanged
    If Not m_blnInitDone Then Return
    m_kernel.PushUndoModifyObject(m_objwrp, False)
    m_tabctl.m_fontColor = UCLibFontColor.Couleur
    UpdatePreview()
  End Sub

  ''' <summary>
  ''' Enter clears the active control, which removes focus and triggers the LostFocus commit; Escape
  ''' restores the selected tab's stored title.
  ''' </summary>
  Private Sub txtTitle_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTitle.KeyUp
    If Not m_blnInitDone Then Return
    If e.KeyCode = Keys.Enter Then
      Me.ActiveControl = Nothing
    End If
    If e.KeyCode = Keys.Escape Then
      Dim title As String = m_tabctl.tabs(m_tabctl.getSelectedTabIndex()).title
      txtTitle.Text = title
      txtTitle.SelectionStart = txtTitle.Text.Length
    End If
  End Sub

  ''' <summary>
  ''' Reloads the stored title on entry so the box never starts from text left over from another
  ''' tab.
  ''' </summary>
  Private Sub txtTitle_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitle.GotFocus
    Dim title As String = m_tabctl.tabs(m_tabctl.getSelectedTabIndex()).title
    txtTitle.Text = title
  End Sub

  ''' <summary>
  ''' The new title goes to the tab's canvas, the model's tabs entry and the list item. The canvas
  ''' is found by the model's selected tab name but the other two by the list box index, so the two
  ''' selections must agree; any exception, such as no selected item, is swallowed.
  ''' </summary>
  Private Sub txtTitle_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitle.LostFocus
    If Not m_blnInitDone Then Return
    Try
      Dim objname As String = m_tabctl.getSelectedTabName()
      Dim title As String = txtTitle.Text

      Dim canvas As LMCanvas.OBJCanvas = CType(m_kernelmanage.GetManageObjectFromName(m_kernel, objname), LMCanvas.OBJCanvas)

      If canvas.m_Title <> title Then
        m_kernel.PushUndoModifyObject(m_objwrp, False)
        canvas.m_Title = title
        Dim selecti As Integer = ListBox1.SelectedIndex
        m_tabctl.tabs(selecti).title = title
        ListBox1.Items(selecti) = objname & "  -  " & title
        UpdatePreview()
      End If
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Selecting a row makes the matching child the active tab, shows its title and raises an
  ''' ObjectMoved event; an empty selection only clears the title box.
  ''' </summary>
  Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
    Dim childs As String()
    If Not m_blnInitDone Then Return
    If ((Not ListBox1.SelectedIndex = -1) And ListBox1.Items.Count > 0) Then
      m_objwrp.GetChildsName(childs)
      m_tabctl.selectTab(childs(ListBox1.SelectedIndex))
      Dim title As String = m_tabctl.tabs(ListBox1.SelectedIndex).title
      txtTitle.Text = title
      m_kernel.RaiseEventObjectMoved(-1)
    Else
      txtTitle.Text = ""
    End If
  End Sub

  ''' <summary>
  ''' Font family names gathered once and shared by all instances of this panel.
  ''' </summary>
  Private Shared s_fonts As New Collection

  <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="GetDeviceCaps")>
  Public Shared Function GetDeviceCaps(ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer
  End Function

  ''' <summary>
  ''' GetDC with a zero window handle returns the screen's device context; each one taken must be
  ''' released with ReleaseDC.
  ''' </summary>
  Public Declare Auto Function GetDC Lib "User32.dll" (ByVal hwnd As IntPtr) As Integer
  Public Declare Auto Function ReleaseDC Lib "User32.dll" (ByVal hwnd As IntPtr, ByVal hDC As IntPtr) As Integer

End Class
