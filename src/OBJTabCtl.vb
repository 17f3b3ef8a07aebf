' Implements a tabbed container for the page editor: a framed box with a header row of tab
' buttons, where each tab's page is a child canvas object matched to its tab by position in the
' kernel's child list. Its look is rendered once into a cached bitmap. Calcul turns the settings
' into rounded-rectangle paths, colors and brushes and passes them to BuildObjectPathAndShadow,
' which draws the shadow, frame, body and header and lays out the tab buttons. ReGenerate then
' fits every child canvas into the body area that render computed and copies the tab titles onto
' the canvases. In the editor, selectTab switches pages by leaving one child edit-visible. Save
' and Load keep the appearance and titles as text lines, and the export methods write CSS, HTML, a
' script call and two generated background images.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports KernelManageObject
Imports KernManage
Imports LMWebCreatorKernelRes11
Imports System.IO
Imports LMUtilRes11
Imports LMCanvas
Imports LMIFrame

''' <summary>
''' Keeps tabs and the kernel's child list in step by index: tab i is shown by child canvas i (see
''' SetTitles, ExportCSSObject and ExportHTMLLayoutObjectPre), so adding or removing one side
''' without the other breaks those loops.
''' </summary>
Public Class OBJTabCtl
    Inherits CLMManageObject

    ''' <summary>
    ''' Filled by Init through GetKernel, and used for every render, selection and export call, so
    ''' Init must run before any of them.
    ''' </summary>
    Private Shadows m_kernel As LMHypKernelWrp11.CLMKernel
    ''' <summary>
    ''' Maps an object name to its managed wrapper, for example a child canvas to OBJCanvas or a new
    ''' frame to OBJIFrame.
    ''' </summary>
    Public m_kernelmanage As New KernManage.CKernelManage
    ''' <summary>
    ''' Created in Init with this object and its wrapper; GetPropertyClass hands it out.
    ''' </summary>
    Public m_netcomclass As TabCtlPropertyClass
    Dim m_vbh As New VBHelpers

    ''' <summary>
    ''' Appearance settings read by Calcul when the bitmap is rebuilt. Roundness is the corner
    ''' radius passed to AddRoundRect, and thickness is the frame inset in pixels.
    ''' </summary>
    Public m_ShapeRoundness As Integer = 5
    Public m_BorderThickness As Integer = 1
    ''' <summary>
    ''' Color settings hold palette names or ARGB strings that Calcul resolves with
    ''' FindColorInPalette. A fully transparent border color makes Calcul treat the thickness as 0.
    ''' </summary>
    Public m_BorderColor As String = "ARGB:FF000000"
    Public m_ShadowColor As String = "ARGB:80000000"
    ''' <summary>
    ''' Gradient style codes are read by GetBrush: 0 solid, 1 horizontal, 2 vertical, 3 and 4 the
    ''' two diagonals, 5 radial.
    ''' </summary>
    Public m_BodyGradientStyle As Integer = 0
    Public m_BodyGradientColor1 As String = "GlobalColor1"
    Public m_BodyGradientColor2 As String = "GlobalColor1"
    ''' <summary>
    ''' Light angle (degrees) and elevation (pixels) set the shadow offset in Calcul. The defaults
    ''' of 135 and 14 give an offset of about 10 pixels right and 10 pixels down.
    ''' </summary>
    Public m_LightAngle As Integer = 135
    Public m_Elevation As Integer = 14
    ''' <summary>
    ''' Size of the blur mask in Blur. Calcul also shrinks the shape by half of it, rounded, to
    ''' leave room for the soft edge.
    ''' </summary>
    Public m_ShadowBlur As Integer = 5
    ''' <summary>
    ''' Height in pixels of the header band that holds the tab buttons. The body area and every tab
    ''' rule in the CSS are measured from it.
    ''' </summary>
    Public m_HeaderHeight As Integer = 30
    Public m_HeaderGradientStyle As Integer = 0
    Public m_HeaderGradientColor1 As String = "GlobalColor2"
    Public m_HeaderGradientColor2 As String = "GlobalColor2"
    ''' <summary>
    ''' Hover colors and style are used only by ExportCSSObject, to render the strip that active
    ''' tabs show on the web page.
    ''' </summary>
    Public m_HoverGradientStyle As Integer = 0
    Public m_HoverGradientColor1 As String = "GlobalSelect"
    Public m_HoverGradientColor2 As String = "GlobalSelect"

    ''' <summary>
    ''' CTab entries in display order. Each keeps its title and the button offset, width and title
    ''' offsets computed in BuildObjectPathAndShadow.
    ''' </summary>
    Public tabs As New ArrayList
    ''' <summary>
    ''' Button sizing mode: 0 gives every tab an equal share of the header, 1 gives each its title
    ''' width plus an equal share of the space left over.
    ''' </summary>
    Public m_butSizing As Integer = 1
    ''' <summary>
    ''' Title alignment inside a button: 0 left, 1 centered, 2 right.
    ''' </summary>
    Public m_butAlign As Integer = 1
    Public Const settingYes As String = "yes"
    Public Const settingNo As String = "no"
    Public Const settingAutoH As String = "autoh"
    Public Const settingAutoV As String = "autov"
    Public Const settingAutoB As String = "autob"
    ''' <summary>
    ''' Page overflow mode. OverwriteCanvasExportCSSObject maps each of these constants to a CSS
    ''' overflow rule for the exported page canvases.
    ''' </summary>
    Public m_scrolling As String = settingAutoB

    ''' <summary>
    ''' Body rectangle below the header, set by every Calcul call and read by maximizeChildren to
    ''' place the child canvases. The hover render during export also overwrites it, so the last
    ''' call wins.
    ''' </summary>
    Public m_BodyX, m_BodyY, m_BodyW, m_BodyH As Integer

    ''' <summary>
    ''' Font settings for the tab titles. Drawing and export use only height, italic, underline,
    ''' face name and weight, and weight counts as bold only when it equals FW_BOLD. Save and Load
    ''' round-trip the other fields unchanged.
    ''' </summary>
    Public m_logfont As LOGFONT

    ''' <summary>
    ''' Win32 LOGFONT layout with sequential marshalling. The face name is a fixed 32-character
    ''' buffer when marshalled.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure LOGFONT
        Dim lfHeight As Integer
        Dim lfWidth As Integer
        Dim lfEscapement As Integer
        Dim lfOrientation As Integer
        Dim lfWeight As Integer
        Dim lfItalic As Byte
        Dim lfUnderline As Byte
        Dim lfStrikeOut As Byte
        Dim lfCharSet As Byte
        Dim lfOutPrecision As Byte
        Dim lfClipPrecision As Byte
        Dim lfQuality As Byte
        Dim lfPitchAndFamily As Byte
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public lfFaceName As String
    End Structure

    ''' <summary>
    ''' Called with LOGPIXELSY on the desktop DC to read the screen's vertical DPI, which converts
    ''' between points and pixels.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("gdi32.dll")> Public Shared Function GetDeviceCaps(ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer

    End Function


    ''' <summary>
    ''' GetDC(0) returns the desktop device context. Each use in this class is paired with ReleaseDC
    ''' right after the DPI is read.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("User32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Public Shared Function GetDC(ByVal hwnd As IntPtr) As Integer
    End Function


    <System.Runtime.InteropServices.DllImport("User32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Public Shared Function ReleaseDC(ByVal hwnd As IntPtr, ByVal hDC As IntPtr) As Integer
    End Function

    ' Font weight (boldness) values 

    Const FW_DONTCARE As Integer = 0
    ''' <summary>
    ''' Win32 font weights. Only FW_REGULAR (Init default) and FW_BOLD (bold test in Draw, export
    ''' and layout) are used.
    ''' </summary>
    Const FW_THIN As Integer = 100
    Const FW_EXTRALIGHT As Integer = 200
    Const FW_LIGHT As Integer = 300
    Const FW_NORMAL As Integer = 400
    Const FW_MEDIUM As Integer = 500
    Const FW_SEMIBOLD As Integer = 600
    Const FW_BOLD As Integer = 700
    Const FW_EXTRABOLD As Integer = 800
    Const FW_HEAVY As Integer = 900

    ''' <summary>
    ''' Alternative names that share the values above.
    ''' </summary>
    Const FW_BLACK As Integer = 900
    Const FW_DEMIBOLD As Integer = 600
    Const FW_REGULAR As Integer = 400
    Const FW_ULTRABOLD As Integer = 800
    Const FW_ULTRALIGHT As Integer = 200

    ' CharSet values 
    Const ANSI_CHARSET As Integer = 0
    ''' <summary>
    ''' Win32 character set codes. Init stores DEFAULT_CHARSET.
    ''' </summary>
    Const DEFAULT_CHARSET As Integer = 1
    Const SYMBOL_CHARSET As Integer = 2
    Const SHIFTJIS_CHARSET As Integer = 128
    Const HANGEUL_CHARSET As Integer = 129
    Const CHINESEBIG5_CHARSET As Integer = 136
    Const OEM_CHARSET As Integer = 255

    ' OutPrecision values 
    Const OUT_CHARACTER_PRECIS As Integer = 2
    ''' <summary>
    ''' Output precision codes. Init stores OUT_STROKE_PRECIS.
    ''' </summary>
    Const OUT_DEFAULT_PRECIS As Integer = 0
    Const OUT_DEVICE_PRECIS As Integer = 5
    Const OUT_STROKE_PRECIS As Integer = 3

    ' ClipPrecision values 
    Const CLIP_DEFAULT_PRECIS As Integer = 0
    ''' <summary>
    ''' Clipping precision codes. Init stores CLIP_STROKE_PRECIS.
    ''' </summary>
    Const CLIP_CHARACTER_PRECIS As Integer = 1
    Const CLIP_STROKE_PRECIS As Integer = 2

    ' Quality values 
    Const DEFAULT_QUALITY As Integer = 0
    ''' <summary>
    ''' Quality codes. Init stores DEFAULT_QUALITY.
    ''' </summary>
    Const DRAFT_QUALITY As Integer = 1
    Const PROOF_QUALITY As Integer = 2

    ' Pitch values 
    Const DEFAULT_PITCH As Integer = 0
    ''' <summary>
    ''' Pitch codes, combined with a family flag in lfPitchAndFamily.
    ''' </summary>
    Const FIXED_PITCH As Integer = 1
    Const VARIABLE_PITCH As Integer = 2

    ' Pattern Type values 
    Const OPAQUE As Integer = 2
    Const TRANSPARENT As Integer = 1

    ''' <summary>
    ''' GetDeviceCaps index for pixels per logical inch along the screen height.
    ''' </summary>
    Const LOGPIXELSY As Integer = 90
    ''' <summary>
    ''' Family flag ORed with the pitch in Init.
    ''' </summary>
    Const FF_SWISS As Integer = 32
    ''' <summary>
    ''' Cached render of the frame. Nothing means it must be rebuilt, which Draw, DrawThumbnail and
    ''' OnActivated do on demand, and which Load forces.
    ''' </summary>
    Public m_bmptabctl As Bitmap = Nothing

    ''' <summary>
    ''' Title text color, resolved through the palette. Draw and export use only its red, green and
    ''' blue parts.
    ''' </summary>
    Public m_fontColor As String = "ARGB:FF000000"
    ''' <summary>
    ''' Localized strings, such as RES_SECTION for the default titles that AddNewTab gives.
    ''' </summary>
    Dim m_ResMan As New System.Resources.ResourceManager("LMTabCtl.strings", MyBase.GetType().Assembly)
    ''' <summary>
    ''' Re-entry guard for OnActivated. Every exit after it is set clears it again.
    ''' </summary>
    Dim inActivate As Boolean = False

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Must run before any other member. It stores the object wrapper, fetches the kernel, creates
    ''' the property class and sets the wrapper flags. It then fills m_logfont with a 14-point Arial
    ''' default measured at the current screen DPI.
    ''' </summary>
    Public Overrides Sub Init(ByVal objet As Object)
        Dim dc, dpiY As Integer

        m_privateobjectwrp = objet
        m_objectwrp.GetKernel(m_kernel)
        m_netcomclass = New TabCtlPropertyClass(m_objectwrp, Me)
        m_objectwrp.floating = 0
        m_objectwrp.display = 1
        m_objectwrp.autoheight = False
        m_objectwrp.IsCanBeParent = False


        '------------------ Font Calculation ------------------
        dc = GetDC(0)
        m_logfont.lfWidth = 0
        dpiY = GetDeviceCaps(dc, LOGPIXELSY)
        ' Converts 14 points to pixels, negated so the value means character height in LOGFONT
        ' terms. At 96 DPI this is -18.67, which the Integer field stores as -19.
        m_logfont.lfHeight = -((14 * dpiY) / 72)
        m_logfont.lfEscapement = 0
        m_logfont.lfOrientation = 0
        m_logfont.lfWeight = FW_REGULAR '0x00000190
        m_logfont.lfItalic = 0
        m_logfont.lfUnderline = 0
        m_logfont.lfStrikeOut = 0
        m_logfont.lfCharSet = DEFAULT_CHARSET
        m_logfont.lfOutPrecision = OUT_STROKE_PRECIS
        m_logfont.lfClipPrecision = CLIP_STROKE_PRECIS
        m_logfont.lfQuality = DEFAULT_QUALITY
        ' Pitch and family share one byte, so the two flags are ORed.
        m_logfont.lfPitchAndFamily = VARIABLE_PITCH Or FF_SWISS
        m_logfont.lfFaceName = "Arial"
        ReleaseDC(0, dc)

        MyBase.SupportsApparition = True
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            ' Before Init sets the wrapper there is no name, so an empty string is returned.
            If m_objectwrp Is Nothing Then Return ""
            Return m_objectwrp.objectname
        End Get
    End Property

    ''' <summary>
    ''' Typed view of the base class's wrapper field set in Init. Most members here reach the kernel
    ''' object through it.
    ''' </summary>
    Public ReadOnly Property m_objectwrp() As LMHypKernelWrp11.CLMObject
        Get
            Return m_privateobjectwrp
        End Get
    End Property

    ''' <summary>
    ''' One-based list of page paths queued by Load and consumed once by OnActivated, which clears
    ''' it on every path that gets past the empty check.
    ''' </summary>
    Public m_ListLoadOlTab As New Collection

    ''' <summary>
    ''' Builds the pages that Load queued. For each path it adds a locked canvas child, then a frame
    ''' inside that canvas that shows the path, then selects the first page. It returns False when
    ''' nothing is queued, when the list starts with NULL, or when an object cannot be created.
    ''' </summary>
    Public Overrides Function OnActivated() As Boolean
        If inActivate Then
            Return False
        Else
            inActivate = True
        End If

        ' A missing bitmap is rendered first, which also sizes any existing children to the body
        ' area.
        If (m_bmptabctl Is Nothing) Then
            ReGenerate()
        End If


        If m_ListLoadOlTab.Count = 0 Then
            inActivate = False
            Return False
        End If

        ' Save writes NULL for every page path, so a reloaded list starts with NULL and is dropped
        ' without building pages. Only the first entry is checked.
        If (m_ListLoadOlTab.Item(1) = "NULL") Then
            m_ListLoadOlTab.Clear()
            inActivate = False
            Return False
        End If

        Dim ListTab As New Collection
        Dim ListTabData As New Collection
        Dim strobjname As String
        Dim strpath As String
        Dim obj As LMHypKernelWrp11.CLMObject = Nothing
        Dim index As Integer
        Dim objObj As Object

        ' Object creation is bracketed by UndoStop and UndoStart. Both early returns below also
        ' call UndoStart so the pair stays balanced.
        m_kernel.UndoStop()
        For Each strpath In m_ListLoadOlTab
            ' First pass: one canvas per queued path, added as a child in queue order so that
            ' canvas k matches tab k. Its name and wrapper are kept for the second pass.
            strobjname = m_kernel.AddObjectNoDlgDim0("LMCanvas")
            objObj = obj
            m_kernel.GetObjectFromName(strobjname, objObj)
            obj = objObj

            If obj Is Nothing Then
                inActivate = False
                m_kernel.UndoStart()
                Return False
            End If

            ListTab.Add(strobjname)
            m_objectwrp.AddChild(strobjname)
            obj.Lock = True
            ListTabData.Add(obj)
        Next

        ' Resizes the new canvases to the body rectangle before the second pass, because each
        ' frame copies its canvas's width and height.
        ReGenerate()
        index = 1

        ' Second pass: one frame per path, walked in the same order as the first pass, so the
        ' running index pairs each frame with its own canvas in ListTabData.
        For Each strpath In m_ListLoadOlTab
            strobjname = m_kernel.AddObjectNoDlgDim0("LMIFRAME")
            Dim obj2 As OBJIFrame = CType(m_kernelmanage.GetManageObjectFromName(m_kernel, strobjname), OBJIFrame)
            If obj2 Is Nothing Then
                inActivate = False
                m_kernel.UndoStart()
                Return False
            End If
            ' The path is either an external link or, for local files, the absolute path that Load
            ' derived.
            obj2.m_src = strpath
            obj = ListTabData.Item(index)
            index += 1
            Dim obj3 As LMHypKernelWrp11.CLMObject
            objObj = obj3
            m_kernel.GetObjectFromName(strobjname, objObj)
            obj3 = objObj
            ' The frame becomes a child of the page canvas and fills it from its top-left corner.
            obj.AddChild(strobjname)
            obj3.x = 0
            obj3.w = obj.w
            obj3.y = 0
            obj3.h = obj.h

            m_kernel.ReflectSizeChange(strobjname)
        Next

        m_ListLoadOlTab.Clear()
        inActivate = False
        ' The first created page becomes the visible one. The new pages are all visible, so the
        ' first is hidden beforehand, as in AddNewTab, for selectTab to hide the others.
        m_kernel.SetEditVisibleStateToObject(ListTab.Item(1), 0)
        selectTab(ListTab.Item(1))

        ' Notifies the kernel of the move and reselects this container before undo recording
        ' resumes.
        m_kernel.RaiseEventObjectMoved(-1)
        m_kernel.SelectObjectByName(Me.ObjectName)
        m_kernel.UndoStart()
    End Function

    ''' <summary>
    ''' Reads the format that Save writes, in the same order. Any exception, such as a non-numeric
    ''' token or a missing line, returns False. Fields read before the failure keep their new
    ''' values.
    ''' </summary>
    Public Overrides Function Load(ByVal fio As KernFileIO.KernFileIO) As Boolean
        Try
            Dim chaine As String, chaine2 As String
            fio.LoadStringW(chaine)
            Dim vars() As String = chaine.Split(" ")
            ' The first line has four tokens. Tokens 0 and 3 are ignored, matching the zeros that
            ' Save writes around roundness and thickness. Strings become Integers by implicit
            ' conversion, which throws on text.
            m_ShapeRoundness = vars(1)
            m_BorderThickness = vars(2)
            fio.LoadStringW(m_BorderColor)
            fio.LoadStringW(m_ShadowColor)
            fio.LoadStringW(m_BodyGradientColor1)
            fio.LoadStringW(m_BodyGradientColor2)


            fio.LoadStringW(chaine)
            vars = chaine.Split(" ")
            ' Second line: light angle, elevation, blur and body gradient style.
            m_LightAngle = vars(0)
            m_Elevation = vars(1)
            m_ShadowBlur = vars(2)
            m_BodyGradientStyle = vars(3)

            fio.LoadStringW(chaine)
            vars = chaine.Split(" ")
            ' Third line: token 0 is ignored (Save writes 1), then header height, header style and
            ' hover style.
            m_HeaderHeight = vars(1)
            m_HeaderGradientStyle = vars(2)
            m_HoverGradientStyle = vars(3)
            fio.LoadStringW(m_HeaderGradientColor1)
            fio.LoadStringW(m_HeaderGradientColor2)
            fio.LoadStringW(m_HoverGradientColor1)
            fio.LoadStringW(m_HoverGradientColor2)


            ' Drops the cached render so the next draw rebuilds it from the loaded settings.
            m_bmptabctl = Nothing

            tabs.Clear()
            Dim nbtabs As Integer
            Dim i As Integer
            ' Tab count, then a title line and a page path line for each tab.
            fio.LoadStringW(chaine2)
            nbtabs = CInt(chaine2)
            For i = 0 To nbtabs - 1
                Dim newtab As New CTab
                fio.LoadStringW(newtab.title)
                tabs.Add(newtab)
                Dim strPath As String = ""
                fio.LoadStringW(strPath)
                ' External links are kept as they are and the NULL marker is kept literally. Any
                ' other path is made absolute against the current document.
                If VBHelpers.IsExternalLink(strPath) Then
                    ' Cas page URL
                ElseIf strPath <> "NULL" Then
                    strPath = m_kernel.FileToAbsolutePath(strPath)
                End If

                ' Queued for OnActivated, which turns the paths into canvases with frames.
                m_ListLoadOlTab.Add(strPath)
            Next


            ' Sizing and alignment. The two trailing tokens that Save writes are ignored.
            fio.LoadStringW(chaine2)
            vars = chaine2.Split(" ")
            m_butSizing = CInt(vars(0))
            m_butAlign = CInt(vars(1))

            fio.LoadStringW(chaine2)
            vars = chaine2.Split(" ")
            m_logfont.lfHeight = CInt(vars(0))
            m_logfont.lfWidth = CInt(vars(1))
            m_logfont.lfEscapement = CInt(vars(2))
            m_logfont.lfOrientation = CInt(vars(3))
            m_logfont.lfWeight = CInt(vars(4))
            m_logfont.lfItalic = CInt(vars(5))
            m_logfont.lfUnderline = CInt(vars(6))
            m_logfont.lfStrikeOut = CInt(vars(7))
            m_logfont.lfCharSet = CInt(vars(8))
            m_logfont.lfOutPrecision = CInt(vars(9))
            m_logfont.lfClipPrecision = CInt(vars(10))
            m_logfont.lfQuality = CInt(vars(11))
            m_logfont.lfPitchAndFamily = CInt(vars(12))
            ' A face name can contain spaces, so every token from index 13 on is joined back. For
            ' example, "... 34 Times New Roman" gives "Times New Roman".
            m_logfont.lfFaceName = String.Join(" ", vars.Skip(13))

            fio.LoadStringW(m_fontColor)
            fio.LoadStringW(m_scrolling)

        Catch
            Return False
        End Try

        Return True
    End Function

    Public Overrides Function SetPageMarkerTag() As String
        Return "TABCTL {"
    End Function

    ''' <summary>
    ''' Writes one string per line in the order that Load reads. Each page path is written as NULL,
    ''' so pages are not rebuilt from paths on the next load.
    ''' </summary>
    Public Overrides Function Save(ByVal fio As KernFileIO.KernFileIO) As Boolean
        Dim chaine As String
        ' Fixed zeros surround roundness and thickness, for example "0 5 1 0" with the defaults.
        chaine = 0 & " " & m_ShapeRoundness & " " & m_BorderThickness & " " & 0
        fio.WriteString(chaine)
        fio.WriteString(m_BorderColor)
        fio.WriteString(m_ShadowColor)
        fio.WriteString(m_BodyGradientColor1)
        fio.WriteString(m_BodyGradientColor2)

        fio.WriteString(m_LightAngle & " " & m_Elevation & " " & m_ShadowBlur & " " & m_BodyGradientStyle)

        fio.WriteString(1 & " " & m_HeaderHeight & " " & m_HeaderGradientStyle & " " & m_HoverGradientStyle)
        fio.WriteString(m_HeaderGradientColor1)
        fio.WriteString(m_HeaderGradientColor2)
        fio.WriteString(m_HoverGradientColor1)
        fio.WriteString(m_HoverGradientColor2)

        fio.WriteString(tabs.Count)
        Dim tab As CTab
        For Each tab In tabs
            ' An empty title is replaced with a single space before writing. The change also stays
            ' on the tab in memory.
            If tab.title = "" Then
                tab.title = " "
            End If
            fio.WriteString(tab.title)
            fio.WriteString("NULL")
        Next

        ' Two fixed zeros follow sizing and alignment, and Load skips them.
        chaine = m_butSizing.ToString & " " & m_butAlign.ToString & " 0 0"
        fio.WriteString(chaine)

        ' The fields are joined with spaces and the face name comes last, which is why Load can
        ' rejoin it from token 13.
        chaine = m_logfont.lfHeight.ToString & " " & _
            m_logfont.lfWidth.ToString & " " & _
            m_logfont.lfEscapement.ToString & " " & _
            m_logfont.lfOrientation.ToString & " " & _
            m_logfont.lfWeight.ToString & " " & _
            m_logfont.lfItalic.ToString & " " & _
            m_logfont.lfUnderline.ToString & " " & _
            m_logfont.lfStrikeOut.ToString & " " & _
            m_logfont.lfCharSet.ToString & " " & _
            m_logfont.lfOutPrecision.ToString & " " & _
            m_logfont.lfClipPrecision.ToString & " " & _
            m_logfont.lfQuality.ToString & " " & _
            m_logfont.lfPitchAndFamily.ToString & " " & _
            m_logfont.lfFaceName
        fio.WriteString(chaine)
        fio.WriteString(m_fontColor)
        fio.WriteString(m_scrolling)
        Return True
    End Function


    Public Overrides Sub PreSave()

    End Sub


    ''' <summary>
    ''' Draws the cached frame scaled into the given rectangle, then draws each tab title at the
    ''' offsets from the last layout. The selected tab's title is wrapped in brackets.
    ''' </summary>
    Public Overrides Sub Draw(ByVal graf As Graphics, ByVal xi As Integer, ByVal yi As Integer, ByVal wi As Integer, ByVal hi As Integer)
        If m_bmptabctl Is Nothing Then
            ReGenerate()
        End If
        If Not m_bmptabctl Is Nothing Then
            graf.DrawImage(m_bmptabctl, xi, yi, wi, hi)
        End If

        Dim alpha, red, green, blue, argb, dpiY As Integer
        ' Only red, green and blue are used, so the font opacity is ignored.
        m_kernel.FindColorInPalette(m_fontColor, alpha, red, green, blue, argb, 0)
        Dim fontsize As Double, style As FontStyle
        Dim myFont As Font
        Dim hDC As IntPtr = GetDC(0)
        dpiY = GetDeviceCaps(hDC, LOGPIXELSY)
        ReleaseDC(0, hDC)
        ' Converts the LOGFONT pixel height back to points. With -19 at 96 DPI this gives 14.25.
        fontsize = -CDbl(m_logfont.lfHeight * 72) / dpiY
        ' Rounds down to a multiple of 0.5: 14.25 becomes 14.0, and 13.7 becomes 13.5.
        fontsize -= (fontsize Mod 0.5)
        style = FontStyle.Regular
        If m_logfont.lfItalic Then
            style = style Or FontStyle.Italic
        End If
        If m_logfont.lfUnderline Then
            style = style Or FontStyle.Underline
        End If
        ' Only a weight of exactly 700 counts as bold, so 600 or 800 draw as regular.
        If m_logfont.lfWeight = FW_BOLD Then
            style = style Or FontStyle.Bold
        End If
        ' The point value is passed as a pixel size, as BuildObjectPathAndShadow does, so Draw
        ' measures and draws with the same font that the layout used.
        myFont = New Font(m_logfont.lfFaceName, CSng(fontsize), style, GraphicsUnit.Pixel)

        Dim tab As CTab
        ' Title sizes are measured again with this graphics object, but button and title offsets
        ' stay as the last ReGenerate computed them.
        For Each tab In tabs
            tab.CalcTitleWidth(graf, myFont)
        Next

        ' Index of the first edit-visible child, or -1 when no child is visible, in which case no
        ' title gets brackets.
        Dim selectedtab As Integer = getSelectedTabIndex()

        Dim i As Integer
        For i = 0 To tabs.Count - 1
            tab = tabs.Item(i)
            Dim br As New SolidBrush(Color.FromArgb(red, green, blue))
            If i = selectedtab Then
                graf.DrawString("[" & tab.title & "]", myFont, br, xi + tab.butoffset + tab.titleoffsetx, yi + tab.titleoffsety)
            Else
                graf.DrawString(tab.title, myFont, br, xi + tab.butoffset + tab.titleoffsetx, yi + tab.titleoffsety)
            End If
            br.Dispose()
        Next
        myFont.Dispose()

    End Sub


    ''' <summary>
    ''' Scales only the cached frame bitmap into the thumbnail, without tab titles.
    ''' </summary>
    Public Overrides Sub DrawThumbnail(ByVal graf As Graphics, ByVal wi As Integer, ByVal hi As Integer)
        If m_bmptabctl Is Nothing Then
            ReGenerate()
        End If
        If Not m_bmptabctl Is Nothing Then
            graf.DrawImage(m_bmptabctl, 0, 0, wi, hi)
        End If
    End Sub

    ''' <summary>
    ''' Cuts the cached bitmap into top, middle and bottom images saved next to the given file with
    ''' Top, Middle and Bottom added to its name, and returns their web-relative paths. It needs
    ''' m_bmptabctl to exist. hbottom is only read, so the caller sets the bottom height. Save
    ''' errors are ignored.
    ''' </summary>
    Public Sub SplitImage(ByVal filename As String, ByVal w As Integer, ByVal h As Integer, ByRef filetop As String, ByRef htop As Integer, ByRef filemiddle As String, ByRef hmiddle As Integer, ByRef filebottom As String, ByRef hbottom As Integer)
        Dim fi As New IO.FileInfo(filename)
        filetop = fi.DirectoryName & Path.DirectorySeparatorChar & fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length) & "Top" & fi.Extension
        filemiddle = fi.DirectoryName & Path.DirectorySeparatorChar & fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length) & "Middle" & fi.Extension
        filebottom = fi.DirectoryName & Path.DirectorySeparatorChar & fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length) & "Bottom" & fi.Extension


        ' Vertical shadow offset as Calcul computes it. The defaults give CInt(9.9) = 10.
        Dim offy As Integer = CInt(m_Elevation * Math.Sin(m_LightAngle * 2 * 3.14159 / 360))
        ' The top slice covers both rounded corners, the shadow offset, one pixel and the header.
        ' The defaults give 2*5 + 10 + 1 + 30 = 51.
        htop = 2 * m_ShapeRoundness + offy + 1
        htop += m_HeaderHeight

        Dim b As New Bitmap(w, htop, Imaging.PixelFormat.Format32bppArgb)
        Dim rect As Rectangle = New Rectangle(0, 0, w, htop)
        Dim g As Graphics = Graphics.FromImage(b)
        g.DrawImage(m_bmptabctl, rect, 0, 0, w, htop, GraphicsUnit.Pixel)
        Try
            b.Save(filetop)
        Catch ex As Exception

        End Try

        ' A two-pixel body strip taken from y = htop + offy, which is 61 with the defaults.
        hmiddle = 2
        b = New Bitmap(w, hmiddle, Imaging.PixelFormat.Format32bppArgb)
        rect = New Rectangle(0, 0, w, hmiddle)
        g = Graphics.FromImage(b)
        g.DrawImage(m_bmptabctl, rect, 0, htop + offy, w, hmiddle, GraphicsUnit.Pixel)
        Try
            b.Save(filemiddle)
        Catch ex As Exception

        End Try

        ' The bottom slice is the last hbottom rows of a bitmap of height h.
        b = New Bitmap(w, hbottom, Imaging.PixelFormat.Format32bppArgb)
        rect = New Rectangle(0, 0, w, hbottom)
        g = Graphics.FromImage(b)
        g.DrawImage(m_bmptabctl, rect, 0, h - hbottom, w, hbottom, GraphicsUnit.Pixel)
        Try
            b.Save(filebottom)
        Catch ex As Exception

        End Try

        ' The returned names are converted to paths relative to the web output.
        filetop = m_kernel.FileToRelatifPathWeb(filetop)
        filemiddle = m_kernel.FileToRelatifPathWeb(filemiddle)
        filebottom = m_kernel.FileToRelatifPathWeb(filebottom)
    End Sub

    ''' <summary>
    ''' Installed by ExportCSSObject as the CSS export hook of every page canvas. It sets the page's
    ''' overflow rule from m_scrolling, hides every page but the first, adds this container's
    ''' padding and handles the canvas background. A non-empty strCSSFrame makes it write nothing.
    ''' </summary>
    Public Function OverwriteCanvasExportCSSObject(obj As OBJCanvas, ByVal fio As KernFileIO.KernFileIO, ByRef strCSSObj As String, ByRef strCSSFrame As String, ByVal userid As String, ByVal zindex As Integer, ByVal visible As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
        Dim strOverflow As String
        Dim strAlphaBackground As String = obj.GetBackgroundColor()
        ' Each scrolling constant becomes one CSS overflow rule, and it replaces the canvas's
        ' overflow:hidden.
        Select Case m_scrolling
            Case settingAutoB
                strOverflow = "overflow:auto;"
            Case settingAutoH
                strOverflow = "overflow-x:auto; overflow-y:hidden;"
            Case settingAutoV
                strOverflow = "overflow-x:hidden; overflow-y:auto;"
            Case settingNo
                strOverflow = "overflow:hidden;"
            Case settingYes
                strOverflow = "overflow:visible;"
        End Select

        ' String.Count here is the character count, so this branch runs only for an empty frame
        ' string.
        If strCSSFrame.Count > 0 Then
        Else
            Dim childNames() As String
            m_objectwrp.GetChildsName(childNames)

            ' Looks up the exported canvas among this container's children. Only the first child
            ' keeps display:block, so the page opens on the first tab.
            For i = 0 To childNames.Length - 1
                strCSSObj = strCSSObj.Replace("overflow:hidden;", strOverflow)
                If childNames(i) = userid Then
                    If i > 0 Then
                        strCSSObj = strCSSObj.Replace("display:block;", "display:none;")
                    End If
                    Exit For
                End If
            Next
            ' Appends the padding declarations before the closing brace of the page rule.
            strCSSObj = strCSSObj.Replace("}", GetPaddingCSSString() & "}")

            Dim Cssicons As String = ""

            ' A canvas without children gets its background in its own rule. Otherwise the
            ' background moves to a separate full-size Alpha layer rule, and a NoAlpha rule with
            ' relative positioning is also written.
            If (obj.m_objectwrp.ChildCount() = 0) Then
                strCSSObj = strCSSObj.Replace("}", strAlphaBackground & "}")
                strCSSObj = strCSSObj & Cssicons
                obj.BaseExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
            Else
                strCSSObj = strCSSObj & Cssicons
                obj.BaseExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
                fio.WriteString("#" & userid & "Alpha {position:absolute;left:0px;top:0px;width:100%;height:100%;" & strAlphaBackground & "}")
                fio.WriteString("#" & userid & "NoAlpha {position:relative;}")
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Writes the CSS for the container, one rule set per tab, and the two background images
    ''' (body and hover sprite). Export is skipped entirely when there are no tabs, and stops with
    ''' False when an image cannot be saved.
    ''' </summary>
    Public Overrides Function ExportCSSObject(ByVal fio As KernFileIO.KernFileIO, ByVal strCSSObj As String, ByVal strCSSFrame As String, ByVal userid As String, ByVal zindex As Integer, ByVal visible As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
        If tabs.Count = 0 Then
            Return True
        End If

        ' The object's own size, kept so the padding step below can find the width and height
        ' values in the incoming CSS.
        Dim objw As Integer = m_objectwrp.w
        Dim objh As Integer = m_objectwrp.h

        '------------------------TMP----------------------------
        Dim chainetmp As String
        Dim chainepng As String
        Dim directorypng As String
        Dim fi As FileInfo

        Dim tmpcanvas As OBJCanvas

        Dim childNames() As String
        m_objectwrp.GetChildsName(childNames)

        Dim i As Integer
        ' Hooks each page canvas's CSS export to OverwriteCanvasExportCSSObject and marks every
        ' page after the first as initially hidden. The child list must hold at least as many
        ' entries as there are tabs.
        For i = 0 To tabs.Count - 1
            tmpcanvas = m_kernelmanage.GetManageObjectFromName(m_kernel, childNames(i))
            tmpcanvas.FctOverwriteExportCSSObject = AddressOf OverwriteCanvasExportCSSObject
            If (i > 0) Then
                tmpcanvas.m_objectwrp.IsInitialyVisible = False
            End If
        Next


        ' Renders the whole frame for the web and scales it to the export size.
        Dim btm As Bitmap = Calcul(0, 0, m_objectwrp.w, m_objectwrp.h, m_ShapeRoundness, m_BorderThickness, m_BorderColor, m_ShadowColor, m_BodyGradientColor1, m_BodyGradientColor2, m_BodyGradientStyle, m_LightAngle, m_Elevation, m_ShadowBlur, m_HeaderHeight, m_HeaderGradientStyle, m_HeaderGradientColor1, m_HeaderGradientColor2, True)
        m_kernel.GetCurrentHTMLName(chainetmp)
        chainetmp = chainetmp.ToLower
        fi = New FileInfo(chainetmp)
        ' Images go into a lower-case "images" folder beside the current HTML file, which is
        ' created if missing.
        directorypng = fi.DirectoryName & Path.DirectorySeparatorChar & "images"
        directorypng = directorypng.ToLower

        If Directory.Exists(directorypng) = False Then
            Directory.CreateDirectory(directorypng)
        End If
        ' Final and temporary names combine the page and object names. For example, page
        ' "Index.html" and object "Tab1" give "index_tab1.png" and "index_tab1tmp.png".
        chainetmp = directorypng & Path.DirectorySeparatorChar & fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length).ToLower & "_" & m_objectwrp.objectname.ToLower & ".png"
        chainepng = directorypng & Path.DirectorySeparatorChar & fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length).ToLower & "_" & m_objectwrp.objectname.ToLower & "tmp.png"

        Dim btm2 As New Bitmap(w, h, Imaging.PixelFormat.Format32bppArgb)
        Dim graf2 As Graphics = Graphics.FromImage(btm2)
        graf2.DrawImage(btm, 0, 0, w, h)
        Try
            ' A bitmap that cannot be saved ends the export with False before any CSS is written.
            btm2.Save(chainepng.ToLower)
        Catch ex As Exception
            Return False
        End Try

        ' The URL returned here is the one placed in the background rule below.
        Dim chaineurl As String = m_vbh.OptimiseFileCompare(m_kernel, chainetmp, chainepng)
        chainetmp = ""
        chainepng = ""
        directorypng = ""
        fi = Nothing
        btm2 = Nothing
        graf2 = Nothing

        '-------------------- HOVER BACKGROUND -------------------------
        Dim hheight As Integer = m_HeaderHeight + m_BorderThickness * 2 + 20

        ' Hover strip: the header band rendered with the hover gradient, with a height of header +
        ' 2 * thickness + 20. The defaults give 52. Active tabs use slices of it.
        Dim btmh As Bitmap = Calcul(0, 0, m_objectwrp.w, hheight, m_ShapeRoundness, m_BorderThickness, m_BorderColor, m_ShadowColor, m_BodyGradientColor1, m_BodyGradientColor2, m_BodyGradientStyle, m_LightAngle, m_Elevation, m_ShadowBlur, m_HeaderHeight, m_HoverGradientStyle, m_HoverGradientColor1, m_HoverGradientColor2, True)
        m_kernel.GetCurrentHTMLName(chainetmp)
        chainetmp = chainetmp.ToLower
        fi = New FileInfo(chainetmp)
        directorypng = fi.DirectoryName & Path.DirectorySeparatorChar & "images"
        directorypng = directorypng.ToLower

        If Directory.Exists(directorypng) = False Then
            Directory.CreateDirectory(directorypng)
        End If
        chainetmp = directorypng & Path.DirectorySeparatorChar & fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length).ToLower & "_" & m_objectwrp.objectname.ToLower & "_hover.png"
        chainepng = directorypng & Path.DirectorySeparatorChar & fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length).ToLower & "_" & m_objectwrp.objectname.ToLower & "_hovertmp.png"

        btm2 = New Bitmap(w, hheight, Imaging.PixelFormat.Format32bppArgb)
        graf2 = Graphics.FromImage(btm2)
        graf2.DrawImage(btmh, 0, 0, w, hheight)
        Try
            btm2.Save(chainepng.ToLower)
        Catch ex As Exception
            Return False
        End Try

        ' URL of the hover strip, used by every tab's _active class.
        Dim chaineurlHover As String = m_vbh.OptimiseFileCompare(m_kernel, chainetmp, chainepng)
        '--------------------------------------------------------
        Dim iPaddingL As Integer = 0
        Dim iPaddingT As Integer = 0
        Dim iPaddingR As Integer = 0
        Dim iPaddingB As Integer = 0

        ' Padding shrinks the declared width and height so that the box plus its padding keeps the
        ' object's size. With width 500 and left and right padding of 10, "width:500" becomes
        ' "width:480".
        GetPadding(iPaddingL, iPaddingT, iPaddingR, iPaddingB)
        Dim iTotH As Integer = iPaddingL + iPaddingR
        Dim iTotV As Integer = iPaddingT + iPaddingB
        If iTotH > 0 Then
            strCSSObj = strCSSObj.Replace("width:" & objw, "width:" & (objw - iTotH))
        End If
        If iTotV > 0 Then
            strCSSObj = strCSSObj.Replace("height:" & objh, "height:" & (objh - iTotV))
        End If

        ' With no frame string, padding and the background image go into the object's own rule
        ' before the base export writes it.
        If strCSSFrame.Count > 0 Then
        Else
            strCSSObj = strCSSObj.Replace("}", GetPaddingCSSString() & "}")
            strCSSObj = strCSSObj.Replace("}", "background:url('" & chaineurl & "');background-repeat:no-repeat;}")
            MyBase.ExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
        End If

        ' With a frame string, the base export runs unchanged and a separate Childs rule carries
        ' the padding, the reduced size and the background image.
        If strCSSFrame.Count > 0 Then
            MyBase.ExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
            fio.WriteString("#" & userid & "Childs {" & GetPaddingCSSString() & "width:" & w - (iPaddingL + iPaddingR) & "px" & ";height:" & h - (iPaddingT + iPaddingB) & "px" & ";background:url('" & chaineurl & "');background-repeat:no-repeat;}")
        End If
        Dim dpiY As Integer
        Dim hDC As IntPtr = GetDC(0)
        dpiY = GetDeviceCaps(hDC, LOGPIXELSY)
        ReleaseDC(0, hDC)
        Dim str As String
        ' Bold only when the weight is exactly FW_BOLD, as in Draw.
        If m_logfont.lfWeight = FW_BOLD Then
            str = "bold"
        Else
            str = "normal"
        End If

        '--------------------------------------------------------
        Dim alpha, red, green, blue, argb As Integer
        ' The title color is resolved as in Draw, and its opacity is dropped again.
        m_kernel.FindColorInPalette(m_fontColor, alpha, red, green, blue, argb, 0)
        Dim strcolor As String
        ' Produces RRGGBB, as Draw ignoring the opacity. For example, 255, 0, 0 gives FF0000.
        strcolor = red.ToString("X2") & green.ToString("X2") & blue.ToString("X2")
        '-------------------------------------------------------
        For i = 0 To tabs.Count - 1
            Dim tab As CTab = tabs.Item(i)

            ' Each tab gets an absolutely positioned box at its button offset, one border wider
            ' than the button and as tall as the header plus both borders.
            Dim chainetmp2 As String = "#" & userid & "_tab" & i + 1 & " {overflow:hidden;position:absolute;" & "left:" & tab.butoffset & "px;top:0px;" & "width:" & tab.butwidth + m_BorderThickness & "px;height:" & m_HeaderHeight + m_BorderThickness * 2 & "px;}"
            fio.WriteString(chainetmp2)
            ' The active class shows the hover strip shifted left by the button offset, so each
            ' tab shows its own part. A tab at offset 153 gets "-153px 0px".
            chainetmp2 = "." & userid & "_tab" & i + 1 & "_active {background:url('" & chaineurlHover & "');background-repeat:no-repeat;background-position:" & "-" & tab.butoffset & "px 0px;cursor:pointer;}"
            fio.WriteString(chainetmp2)
            ' The inactive class is empty, so the frame background shows through.
            chainetmp2 = "." & userid & "_tab" & i + 1 & "_inactive {}"
            fio.WriteString(chainetmp2)
            ' Pixel size for the web title, truncated by the Integer variable rather than rounded
            ' to half points as in Draw. -19 at 96 DPI gives 14.25, stored as 14.
            Dim fontsize As Integer = -CDbl(m_logfont.lfHeight * 72) / dpiY
            ' The title paragraph sits at the same offsets inside its tab box as Draw uses inside
            ' the button.
            chainetmp2 = "#" & userid & "_txt" & i + 1 & " {" & "position:absolute;" & "left:" & tab.titleoffsetx & "px;top:" & tab.titleoffsety & "px;" & "font-weight:" & str & ";" & "font-family:" & m_logfont.lfFaceName & ";" & "font-size:" & fontsize & "px;" & "color:" & "#" & strcolor & ";"
            If m_logfont.lfItalic Then
                chainetmp2 &= "font-style:italic;"
            End If
            If m_logfont.lfUnderline Then
                chainetmp2 &= "text-decoration:underline;"
            End If

            chainetmp2 &= "}"
            fio.WriteString(chainetmp2)
        Next

        '------------------------------------------------------
        Dim px, py, pw, ph As Integer
        px = 0
        If m_BorderThickness > 0 Then
            px += m_BorderThickness + 1
        End If
        py = m_HeaderHeight + m_BorderThickness * 2
        pw = w
        pw -= px
        pw -= m_BorderThickness
        pw -= 3
        If m_Elevation > 0 Then
            pw -= (m_Elevation - 4)
        End If
        ph = h
        ph -= py
        ph -= m_BorderThickness
        ph -= 3
        If m_Elevation > 0 Then
            ph -= (m_Elevation - 4)
        End If
        ' Removes underlines from links of every state inside the container.
        Dim chainetmp5 As String = "#" & userid & " A:link {text-decoration: none}"
        fio.WriteString(chainetmp5)
        chainetmp5 = "#" & userid & " A:visited {text-decoration: none}"
        fio.WriteString(chainetmp5)
        chainetmp5 = "#" & userid & " A:active {text-decoration: none}"
        fio.WriteString(chainetmp5)
        chainetmp5 = "#" & userid & " A:hover {text-decoration: none}"
        fio.WriteString(chainetmp5)

        Return True
    End Function


    ''' <summary>
    ''' Opens the container div and writes one div per tab. Each div names its page canvas in a
    ''' canvas attribute and holds the title in a paragraph whose id matches the _txt rules from
    ''' ExportCSSObject.
    ''' </summary>
    Public Overrides Function ExportHTMLLayoutObjectPre(ByVal fio As KernFileIO.KernFileIO, ByVal strFrameStart As String, ByVal strFrameEnd As String, ByVal alt As String, ByVal userid As String, ByRef tab As Integer) As Boolean
        If Me.tabs.Count = 0 Then
            Return True
        End If

        fio.WriteString("<div id='" & userid & "'>")

        Dim childNames() As String
        m_objectwrp.GetChildsName(childNames)
        ' The tab lines are written three spaces deeper, and the old indent is restored
        ' afterwards.
        Dim ssindent As String = fio.strindent
        fio.strindent &= "   "
        Dim i As Integer
        For i = 0 To Me.tabs.Count - 1
            Dim tab2 As CTab = Me.tabs.Item(i)
            fio.WriteString("<div id='" & userid & "_tab" & i + 1 & "' canvas='" & childNames(i) & "'>" & "<p id='" & userid & "_txt" & i + 1 & "'>" & tab2.title & "</p>" & "</div>")
        Next
        fio.strindent = ssindent

        Return True
    End Function

    ''' <summary>
    ''' Closes the container div opened by ExportHTMLLayoutObjectPre, and is skipped in the same
    ''' no-tab case.
    ''' </summary>
    Public Overrides Function ExportHTMLLayoutObjectNext(ByVal fio As KernFileIO.KernFileIO, ByVal strFrameEnd As String, ByRef tab As Integer) As Boolean
        If Me.tabs.Count = 0 Then
            Return True
        End If
        fio.WriteString("</div>")
        Return True

    End Function


    ''' <summary>
    ''' Writes one script line that registers the control with the base parameters, the tab count
    ''' and a fixed 1.
    ''' </summary>
    Public Overrides Function ExportToDHTML(ByVal fio As KernFileIO.KernFileIO, ByVal userid As String, ByVal strBaseParam As String) As Boolean
        If Me.tabs.Count = 0 Then
            Return True
        End If
        Dim str As String
        str = "LMObjects" & "[" & "objindex++" & "]" & " = LMTabCtl(" & strBaseParam & ", " & tabs.Count & ", " & "1" & ");"
        fio.WriteString(str)
        Return True
    End Function

    Public Overrides Function GetPresetName() As String
        Return "TabCtl"
    End Function

    ''' <summary>
    ''' Renders the frame, which also sets the body rectangle, then fits the children into that
    ''' rectangle, then copies the titles onto them. maximizeChildren needs the body values from
    ''' this render.
    ''' </summary>
    Public Overrides Sub ReGenerate()
        m_bmptabctl = Calcul(0, 0, m_objectwrp.w, m_objectwrp.h, m_ShapeRoundness, m_BorderThickness, m_BorderColor, m_ShadowColor, m_BodyGradientColor1, m_BodyGradientColor2, m_BodyGradientStyle, m_LightAngle, m_Elevation, m_ShadowBlur, m_HeaderHeight, m_HeaderGradientStyle, m_HeaderGradientColor1, m_HeaderGradientColor2, False)
        maximizeChildren()
        SetTitles()
    End Sub

    ''' <summary>
    ''' Used here only to push the current titles onto the page canvases. The returned text is
    ''' always empty.
    ''' </summary>
    Public Overrides Function GetInfo() As String
        SetTitles()
        Return ""
    End Function

    Public Overrides Function GetPropertyClass() As Object
        Return m_netcomclass
    End Function

    ''' <summary>
    ''' Keeps one TabTabCtl per object type, keyed by the wrapper's dllname. Later calls reuse it
    ''' and point it at this object with Reset.
    ''' </summary>
    Public Overrides Sub ShowTabElement(ByVal tab As TabPage)
        Dim ttabwidget As TabTabCtl
        If Not m_tabelems.ContainsKey(m_objectwrp.dllname) Then
            ttabwidget = New TabTabCtl(Me, Me.m_objectwrp)
            ttabwidget.BackColor = Color.FromKnownColor(KnownColor.Control)
            ttabwidget.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
            ttabwidget.Dock = DockStyle.Fill
            ttabwidget.Init()
            m_tabelems.Add(m_objectwrp.dllname, ttabwidget)
        Else
            ttabwidget = m_tabelems.Item(m_objectwrp.dllname)
            ttabwidget.Reset(Me, Me.m_objectwrp)
        End If
        tab.Controls.Add(ttabwidget)
    End Sub

    Public Overrides Sub SetTabOptions(ByVal tab As Object)
        ' Passes the fixed preset key "TabCtl" with the wrapper.
        tab.Init(m_objectwrp, "TabCtl")
        tab.Visible = True
    End Sub

    Public Overrides Sub SetTabActions(ByVal tab As Object)
        Dim names() As String
        Dim descriptions() As String
        ' The event names and descriptions come from the wrapper and are passed in matching order.
        m_objectwrp.GetEventsName(names)
        m_objectwrp.GetEventsDescription(descriptions)
        tab.Init(m_objectwrp, "", True, True, names, descriptions)
        tab.Visible = True
    End Sub

    Public Overrides Sub SetTabRollOver(ByVal tab As Object)
        tab.Init(m_objectwrp, "")
        tab.Visible = True
    End Sub

    Public Overrides Function GetTabLink(ByVal tab As Object) As Object
        Return Nothing
    End Function

    Public Overrides Sub SetTabPosition(ByVal tab As Object)
        tab.InitTP(Me.m_objectwrp, True, True, True, False, False, True, True, True, True)
        tab.Visible = True
    End Sub


    ''' <summary>
    ''' Copies appearance, font, sizing and scrolling from another tab control. Tabs are copied by
    ''' title only, so their layout is computed again on the next render. The child canvases are not
    ''' copied here.
    ''' </summary>
    Public Overrides Sub CopyFrom(ByVal obj As KernelManageObject.CLMManageObject)
        Dim buf As OBJTabCtl = obj
        m_ShapeRoundness = buf.m_ShapeRoundness
        m_BorderThickness = buf.m_BorderThickness
        m_BorderColor = buf.m_BorderColor
        m_ShadowColor = buf.m_ShadowColor
        m_BodyGradientColor1 = buf.m_BodyGradientColor1
        m_BodyGradientColor2 = buf.m_BodyGradientColor2
        m_BodyGradientStyle = buf.m_BodyGradientStyle
        m_LightAngle = buf.m_LightAngle
        m_Elevation = buf.m_Elevation
        m_ShadowBlur = buf.m_ShadowBlur
        m_HeaderHeight = buf.m_HeaderHeight
        m_HeaderGradientStyle = buf.m_HeaderGradientStyle
        m_HeaderGradientColor1 = buf.m_HeaderGradientColor1
        m_HeaderGradientColor2 = buf.m_HeaderGradientColor2

        m_HoverGradientStyle = buf.m_HoverGradientStyle
        m_HoverGradientColor1 = buf.m_HoverGradientColor1
        m_HoverGradientColor2 = buf.m_HoverGradientColor2


        tabs.Clear()
        Dim tab As CTab
        For Each tab In buf.tabs
            Dim newtab As New CTab
            newtab.title = tab.title
            tabs.Add(newtab)
        Next
        m_butSizing = buf.m_butSizing
        m_butAlign = buf.m_butAlign
        m_logfont.lfHeight = buf.m_logfont.lfHeight
        m_logfont.lfWidth = buf.m_logfont.lfWidth
        m_logfont.lfEscapement = buf.m_logfont.lfEscapement
        m_logfont.lfOrientation = buf.m_logfont.lfOrientation
        m_logfont.lfWeight = buf.m_logfont.lfWeight
        m_logfont.lfItalic = buf.m_logfont.lfItalic
        m_logfont.lfUnderline = buf.m_logfont.lfUnderline
        m_logfont.lfStrikeOut = buf.m_logfont.lfStrikeOut
        m_logfont.lfCharSet = buf.m_logfont.lfCharSet
        m_logfont.lfOutPrecision = buf.m_logfont.lfOutPrecision
        m_logfont.lfClipPrecision = buf.m_logfont.lfClipPrecision
        m_logfont.lfQuality = buf.m_logfont.lfQuality
        m_logfont.lfPitchAndFamily = buf.m_logfont.lfPitchAndFamily
        m_logfont.lfFaceName = buf.m_logfont.lfFaceName
        m_fontColor = buf.m_fontColor
        ' Both objects now reference the same Bitmap instance.
        m_bmptabctl = buf.m_bmptabctl
        m_scrolling = buf.m_scrolling
    End Sub

    Public Overrides Sub GetDefaultWH(ByRef w As Integer, ByRef h As Integer)
        ' Default size for a new object, which Calcul then shrinks by the shadow offset and blur.
        w = 500
        h = 400
    End Sub


    ''' <summary>
    ''' Softens the shadow edge in place. For each shadow pixel at full shadow alpha, its neighbours
    ''' within the mask radius that are outside the shape and not yet at full alpha take the mask's
    ''' alpha whenever it is higher than theirs. bitmapShape marks the shape area, where the shadow
    ''' must stay empty.
    ''' </summary>
    Sub Blur(ByVal bitmapShape As Bitmap, ByVal bitmapShadow As Bitmap, ByVal valblur As Integer, ByVal Ashadow As Byte, ByVal Rshadow As Byte, ByVal Gshadow As Byte, ByVal Bshadow As Byte)
        Const max_valblur As Integer = 21
        Dim masque(max_valblur, max_valblur) As Byte
        Dim a, b, w, h, coefmx, bytesPerPixel, stride As Integer

        w = bitmapShadow.Width
        h = bitmapShadow.Height

        Dim rect As Rectangle = New Rectangle(0, 0, w, h)
        Dim bits1 As Imaging.BitmapData = bitmapShadow.LockBits(rect, Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppArgb)
        Dim depart As IntPtr = bits1.Scan0
        stride = bits1.Stride
        Dim bits2 As Imaging.BitmapData = bitmapShape.LockBits(rect, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
        Dim departShape As IntPtr = bits2.Scan0

        ' Normalizes the size to an odd value from 2 to 21. 4 becomes 5, and 0 or 1 become 2,
        ' whose radius of 0 leaves only the skipped centre, so the shadow gets no halo.
        If (valblur Mod 2) = 0 Then
            valblur += 1
        End If
        If valblur < 2 Then
            valblur = 2
        End If
        If valblur > max_valblur Then
            valblur = max_valblur
        End If

        ' coefmx is the mask radius in pixels and rmx the distance where alpha fades out. A size
        ' of 5 gives a radius of 2 and a fade-out of 3.
        coefmx = Int((valblur - 1) / 2)
        Dim rmx As Double = coefmx + 1
        Dim dist As Double
        Dim valpixel As Integer

        ' Linear falloff from the centre. With a shadow alpha of 200 and rmx 3, distance 1 gives
        ' 133, distance 2 gives 67 and the corner (2.83) gives 11.
        For a = 0 To (valblur - 1)
            For b = 0 To (valblur - 1)
                dist = Math.Sqrt((a - coefmx) * (a - coefmx) + (b - coefmx) * (b - coefmx))
                If dist > rmx Then
                    valpixel = 0
                Else
                    valpixel = Int(Ashadow * (1 - dist / rmx) + 0.5)
                End If
                If valpixel > 255 Then
                    valpixel = 255
                End If
                masque(a, b) = CByte(valpixel)
            Next

        Next


        masque(coefmx, coefmx) = Ashadow


        Dim Ashadowlocal As Integer
        Dim depart2 As IntPtr
        Dim departRow As IntPtr
        bytesPerPixel = 4


        Dim c, d, alpha As Integer
        ' Walks the locked shadow pixels row by row. Stride is the byte length of a row, and each
        ' pixel takes four bytes.
        For a = 0 To h - 1
            departRow = New IntPtr(depart.ToInt64 + a * stride)
            For b = 0 To w - 1
                depart2 = New IntPtr(departRow.ToInt64 + b * bytesPerPixel)
                Ashadowlocal = Marshal.ReadByte(depart2, 3)

                ' Only pixels already at full shadow alpha spread outward, so the halo grows from
                ' the solid shadow.
                If Ashadowlocal = Ashadow Then
                    For c = -coefmx To coefmx
                        d = a + c
                        If d < 0 Then
                            Continue For
                        End If
                        If d >= h Then
                            Continue For
                        End If

                        Dim depart3 As IntPtr
                        Dim departShape2 As IntPtr

                        ' Row pointers into both bitmaps. The shape bitmap has the same size and
                        ' format, so the shadow's stride fits it too.
                        depart3 = New IntPtr(depart.ToInt64 + d * stride)
                        departShape2 = New IntPtr(departShape.ToInt64 + d * stride)


                        ' d is reused here as the column offset after serving as the row index for
                        ' the pointers above.
                        For d = -coefmx To coefmx
                            If (c = 0 And d = 0) Then
                                Continue For
                            End If
                            If b + d < 0 Then
                                Continue For
                            Else
                                If b + d >= w Then
                                    Continue For
                                Else
                                    Try
                                        depart2 = New IntPtr(departShape2.ToInt64() + (b + d) * bytesPerPixel)

                                        alpha = Marshal.ReadByte(depart2, 3)

                                        ' Skips neighbours inside the shape, so the blur never
                                        ' draws under the object itself.
                                        If alpha = Ashadow Then
                                            Continue For
                                        End If

                                        depart2 = New IntPtr(depart3.ToInt64() + (b + d) * bytesPerPixel)

                                        alpha = Marshal.ReadByte(depart2, 3)

                                        If alpha = Ashadow Then
                                            Continue For
                                        End If
                                        Dim alphamasque As Byte = masque(c + coefmx, d + coefmx)

                                        ' Alpha only grows, so overlapping masks from nearby
                                        ' source pixels keep the strongest value.
                                        If alpha < alphamasque Then

                                            ' Format32bppArgb pixels are stored as blue, green,
                                            ' red, alpha in memory.
                                            Marshal.WriteByte(depart2, 0, Bshadow)
                                            Marshal.WriteByte(depart2, 1, Gshadow)
                                            Marshal.WriteByte(depart2, 2, Rshadow)
                                            Marshal.WriteByte(depart2, 3, alphamasque)

                                        End If
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        Next
                    Next
                End If
            Next
        Next

        ' Both bitmaps must be unlocked before GDI+ can draw them again.
        bitmapShape.UnlockBits(bits2)
        bitmapShadow.UnlockBits(bits1)
    End Sub

    ''' <summary>
    ''' Clears the inset path to transparent with SourceCopy, then fills the full path with the
    ''' brush in normal blending. Inside the frame the fill replaces what was there, and only the
    ''' one-pixel rim blends with the border.
    ''' </summary>
    Private Sub DrawPath(ByVal graph As Graphics, ByVal path As GraphicsPath, ByVal pathTrans As GraphicsPath, ByVal br As Brush)
        Dim brush As SolidBrush
        brush = New SolidBrush(Color.FromArgb(0, 0, 0, 0))
        graph.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        graph.CompositingMode = Drawing2D.CompositingMode.SourceCopy
        graph.FillPath(brush, pathTrans)

        graph.CompositingMode = Drawing2D.CompositingMode.SourceOver

        graph.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        graph.FillPath(br, path)
        brush.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the object bitmap in layers: the blurred shadow, the frame filled with the border
    ''' brush, the body clipped below the header, and the header band. It then lays out the tab
    ''' buttons, storing each tab's button and title offsets, and paints a border-colored separator
    ''' after every button but the last.
    ''' </summary>
    Private Function BuildObjectPathAndShadow(ByVal pathShape As GraphicsPath, ByVal pathInner As GraphicsPath, ByVal pathInnerTrans As GraphicsPath, ByVal w As Integer, ByVal h As Integer, ByVal transx As Integer, ByVal transy As Integer, ByVal col As Color, ByVal valblur As Integer, ByVal brushFrame As Brush, ByVal brushInner As Brush, ByVal Header As Boolean, ByVal header_y As Integer, ByVal header_h As Integer, ByVal brushHeader As Brush, ByVal thick As Integer, ByVal forweb As Boolean) As Bitmap
        Dim btmdest As New Bitmap(w, h, Imaging.PixelFormat.Format32bppArgb)
        Dim grafdest As Graphics = Graphics.FromImage(btmdest)

        Dim btmtmp As Bitmap, btmtmp2 As Bitmap
        Dim grafbtmp As Graphics, grafbtmp2 As Graphics

        Dim brush As SolidBrush, brushshadow As SolidBrush
        brush = New SolidBrush(Color.FromArgb(0, 0, 0, 0))
        brushshadow = New SolidBrush(col)

        Dim mtx As New Matrix
        mtx.Translate(transx, transy)

        ' Mask of the unshifted shape, filled without antialiasing so its inside alpha equals the
        ' shadow alpha exactly, as Blur expects.
        btmtmp = New Bitmap(w, h, Imaging.PixelFormat.Format32bppArgb)
        grafbtmp = Graphics.FromImage(btmtmp)
        grafbtmp.FillPath(brushshadow, pathShape)
        ' The shadow is the shape moved by the light offset, drawn antialiased, with the shape's
        ' own area then cleared to transparent.
        Dim pathtmp As GraphicsPath = pathShape.Clone
        pathtmp.Transform(mtx)

        btmtmp2 = New Bitmap(w, h, Imaging.PixelFormat.Format32bppArgb)
        grafbtmp2 = Graphics.FromImage(btmtmp2)
        grafbtmp2.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        grafbtmp2.FillPath(brushshadow, pathtmp)
        grafbtmp2.SmoothingMode = Drawing2D.SmoothingMode.None
        grafbtmp2.CompositingMode = Drawing2D.CompositingMode.SourceCopy
        grafbtmp2.FillPath(brush, pathShape)
        grafbtmp2.CompositingMode = Drawing2D.CompositingMode.SourceOver


        Blur(btmtmp, btmtmp2, valblur, col.A, col.R, col.G, col.B)

        grafdest.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        grafdest.DrawImage(btmtmp2, 0, 0)
        grafbtmp.Dispose()
        grafbtmp2.Dispose()
        btmtmp.Dispose()
        btmtmp2.Dispose()
        brush.Dispose()
        brushshadow.Dispose()
        pathtmp.Dispose()
        mtx.Dispose()
        ' The frame fill covers the whole shape. With a thickness of 0 it is skipped, and the body
        ' fill alone defines the edge.
        If thick > 0 Then
            grafdest.FillPath(brushFrame, pathShape)
        End If

        Dim y1, y2 As Integer
        ' The body starts one border below the header. With header_y 1, a height of 30 and a
        ' thickness of 1, the body clip starts at y 32 and the header clip covers rows 1 to 30, so
        ' row 31 keeps the frame color as a separator line.
        If Header Then
            y1 = header_y + header_h + thick
            y2 = h
            grafdest.SetClip(New Rectangle(0, y1, w, y2 - y1))
        End If
        DrawPath(grafdest, pathInner, pathInnerTrans, brushInner)
        ' This clip stays in force, so the separators drawn below are limited to the header band.
        grafdest.SetClip(New Rectangle(0, header_y, w, header_h))
        DrawPath(grafdest, pathInner, pathInnerTrans, brushHeader)

        '----------------- Title Calcul -----------------------------
        If tabs.Count > 0 Then
            Dim hDC As IntPtr = GetDC(0)
            Dim dpiY As Integer
            dpiY = GetDeviceCaps(hDC, LOGPIXELSY)
            ReleaseDC(0, hDC)

            Dim fontsize As Double, style As FontStyle
            Dim myFont As Font
            fontsize = -CDbl(m_logfont.lfHeight * 72) / dpiY
            fontsize -= (fontsize Mod 0.5)
            style = FontStyle.Regular
            If m_logfont.lfItalic Then
                style = style Or FontStyle.Italic
            End If
            If m_logfont.lfUnderline Then
                style = style Or FontStyle.Underline
            End If
            If m_logfont.lfWeight = FW_BOLD Then
                style = style Or FontStyle.Bold
            End If
            ' An unknown face name falls back to Arial, and the stored face name is changed to
            ' Arial so later draws and the export use it.
            Try
                myFont = New Font(m_logfont.lfFaceName, CSng(fontsize), style, GraphicsUnit.Pixel)
            Catch
                Try
                    myFont = New Font("Arial", CSng(fontsize), style, GraphicsUnit.Pixel)
                    m_logfont.lfFaceName = "Arial"
                Catch
                End Try
            End Try

            ' Sum of all title widths, used by sizing mode 1.
            Dim ttotalw As Integer = 0
            Dim tab As CTab
            For Each tab In tabs
                tab.CalcTitleWidth(grafdest, myFont)
                ttotalw += tab.titlemetrics.Width
            Next

            Dim x As Integer
            x = m_BorderThickness
            Dim i As Integer
            For i = 0 To tabs.Count - 1
                tab = tabs.Item(i)
                Dim ww As Double
                ' The usable width leaves out the elevation. The last button takes whatever is
                ' left after x, so the row always reaches the right border.
                ww = w - m_Elevation
                If (i = (tabs.Count - 1)) Then
                    tab.butwidth = ww - x - m_BorderThickness
                Else
                    ww = ww - (tabs.Count + 1) * m_BorderThickness
                    ' Mode 1 example with w 500, elevation 14, thickness 1 and titles 60, 70 and
                    ' 79 wide: ww = 486 - 4 = 482 and leftover = 273, so each button gains 91. The
                    ' buttons are 151 and 161 at offsets 1 and 153, and the last is 486 - 315 - 1
                    ' = 170.
                    Select Case m_butSizing
                        Case 0
                            tab.butwidth = ww / tabs.Count
                        Case 1
                            Dim leftover As Double
                            leftover = ww - ttotalw
                            tab.butwidth = tab.titlemetrics.Width + leftover / tabs.Count
                    End Select
                End If
                tab.butoffset = x
                x += tab.butwidth + m_BorderThickness
                ' Centres the title vertically below the top border. A height of 17 in a 30-pixel
                ' header gives 1 + 6.5 + 0.5 = 8.
                tab.titleoffsety = m_BorderThickness + ((m_HeaderHeight - tab.titlemetrics.Height)) / 2 + 0.5
                Dim inset As Integer
                ' Side margin for left and right alignment, equal to the vertical gap. 13 / 2
                ' rounds to 6.
                inset = CInt((m_HeaderHeight - tab.titlemetrics.Height) / 2)
                Select Case m_butAlign
                    Case 0
                        tab.titleoffsetx = inset
                    Case 1
                        tab.titleoffsetx = CInt((tab.butwidth - tab.titlemetrics.Width) / 2 + 0.5)
                    Case 2
                        tab.titleoffsetx = tab.butwidth - inset - tab.titlemetrics.Width
                End Select
                ' Border-wide separator right after each button but the last, in the gap that the
                ' x step leaves.
                If m_BorderThickness > 0 Then
                    If Not (tab Is tabs.Item(tabs.Count - 1)) Then
                        Dim r As New Rectangle(tab.butoffset + tab.butwidth, m_BorderThickness, m_BorderThickness, m_HeaderHeight)
                        grafdest.FillRectangle(brushFrame, r)
                    End If
                End If
            Next
            myFont.Dispose()
        End If
        grafdest.Dispose()
        Return btmdest
    End Function


    ''' <summary>
    ''' Adds a closed rounded rectangle built from four edges and four quarter arcs, going clockwise
    ''' from the top-left. A radius of 0 leaves only the straight edges. Coordinates are truncated
    ''' to whole pixels.
    ''' </summary>
    Sub AddRoundRect(ByVal gp As GraphicsPath, ByVal X As Double, ByVal Y As Double, ByVal width As Double, ByVal height As Double, ByVal radius As Double)
        gp.AddLine(CInt(Int(X + radius)), CInt(Int(Y)), CInt(Int(X + width - radius * 2)), CInt(Int(Y)))
        If radius > 0 Then
            gp.AddArc(CInt(Int(X + width - radius * 2)), CInt(Int(Y)), CInt(Int(radius * 2)), CInt(Int(radius * 2)), 270, 90)
        End If
        gp.AddLine(CInt(Int(X + width)), CInt(Int(Y + radius)), CInt(Int(X + width)), CInt(Int(Y + height - radius * 2)))
        If radius > 0 Then
            gp.AddArc(CInt(Int(X + width - radius * 2)), CInt(Int(Y + height - radius * 2)), CInt(Int(radius * 2)), CInt(Int(radius * 2)), 0, 90)
        End If
        gp.AddLine(CInt(Int(X + width - radius * 2)), CInt(Int(Y + height)), CInt(Int(X + radius)), CInt(Int(Y + height)))
        If radius > 0 Then
            gp.AddArc(CInt(Int(X)), CInt(Int(Y + height - radius * 2)), CInt(Int(radius * 2)), CInt(Int(radius * 2)), 90, 90)
        End If
        gp.AddLine(CInt(Int(X)), CInt(Int(Y + height - radius * 2)), CInt(Int(X)), CInt(Int(Y + radius)))
        If radius > 0 Then
            gp.AddArc(CInt(Int(X)), CInt(Int(Y)), CInt(Int(radius * 2)), CInt(Int(radius * 2)), 180, 90)
        End If
        gp.CloseFigure()
    End Sub

    ''' <summary>
    ''' Builds the brush for a gradient style over the given frame. An unknown style returns
    ''' Nothing.
    ''' </summary>
    Private Function GetBrush(ByVal GradientStyle As Integer, ByVal col1 As Color, ByVal col2 As Color, ByVal frx As Integer, ByVal fry As Integer, ByVal frw As Integer, ByVal frh As Integer) As Brush
        Dim brush As Brush = Nothing
        Select Case GradientStyle
            Case 0
                brush = New SolidBrush(col1)

            Case 1
                Dim linbg As LinearGradientBrush
                linbg = New LinearGradientBrush(New Point(frx, fry), New Point(frx + frw, fry), col1, col2)
                linbg.GammaCorrection = True
                brush = linbg


            Case 2
                Dim linbg As LinearGradientBrush
                linbg = New LinearGradientBrush(New Point(frx, fry), New Point(frx, fry + frh), col1, col2)
                linbg.GammaCorrection = True
                brush = linbg

            Case 3
                Dim linbg As LinearGradientBrush
                linbg = New LinearGradientBrush(New Point(frx, fry), New Point(frx + frw, fry + frh), col1, col2)
                linbg.GammaCorrection = True
                brush = linbg

            Case 4
                Dim linbg As LinearGradientBrush

                linbg = New LinearGradientBrush(New Point(frx, fry + frh), New Point(frx + frw, fry), col1, col2)
                linbg.GammaCorrection = True
                brush = linbg


            Case 5
                Dim gp As GraphicsPath = New GraphicsPath
                Dim recy As Double, pgbrush As PathGradientBrush
                ' Radial style: a circle whose radius is half the frame's diagonal, moved so its
                ' centre lands on the frame's centre. A 400x300 frame gives a radius of 250 and a
                ' shift of (-50, -100).
                recy = System.Math.Sqrt(CDbl((frw * frw) / 4) + CDbl(frh * frh) / 4)
                gp.AddEllipse(New Rectangle(frx, fry, Int(2 * recy), Int(2 * recy)))
                pgbrush = New PathGradientBrush(gp)
                pgbrush.CenterColor = col1
                pgbrush.SurroundColors = {col2}
                Dim cp As PointF
                cp = pgbrush.CenterPoint
                cp.X = frx + recy
                cp.Y = fry + recy
                pgbrush.CenterPoint = cp
                cp.X = Int(frw / 2 - recy)
                cp.Y = Int(frh / 2 - recy)
                pgbrush.TranslateTransform(cp.X, cp.Y)

                brush = pgbrush

        End Select
        Return brush
    End Function

    ''' <summary>
    ''' Converts the settings into paths, colors and brushes and returns the rendered bitmap of size
    ''' wi x hi. It also stores the body rectangle in m_BodyX, m_BodyY, m_BodyW and m_BodyH as a
    ''' side effect. The shape is shrunk to leave room for the shadow offset and the blur.
    ''' </summary>
    Private Function Calcul(ByVal xi As Integer, ByVal yi As Integer, ByVal wi As Integer, ByVal hi As Integer, ByVal p_ShapeRoundness As Integer, ByVal p_BorderThickness As Integer, ByVal p_BorderColor As String, ByVal p_ShadowColor As String, ByVal p_BodyGradientColor1 As String, ByVal p_BodyGradientColor2 As String, ByVal p_BodyGradientStyle As Integer, ByVal p_LightAngle As Integer, ByVal p_Elevation As Integer, ByVal p_ShadowBlur As Integer, ByVal p_HeaderHeight As Integer, ByVal p_HeaderGradientStyle As Integer, ByVal p_HeaderGradientColor1 As String, ByVal p_HeaderGradientColor2 As String, ByVal forweb As Boolean) As Bitmap
        '----------------------Preparation------------------------------------
        Dim xShape, yShape, wShape, hShape As Integer
        Dim offx, offy As Integer
        ' Shadow offset from elevation and light angle. 135 degrees and 14 give +10 and +10 after
        ' Integer rounding, so for 500x400 the shape starts at 0,0 and is 490x390 before the blur
        ' shrink.
        offx = -p_Elevation * Math.Cos((p_LightAngle * 2 * 3.14159 / 360))
        offy = p_Elevation * Math.Sin((p_LightAngle * 2 * 3.14159 / 360))
        ' A negative offset moves the shape instead, so the shadow still fits inside the bitmap.
        If offx >= 0 Then
            wShape = wi - offx
            xShape = xi
        Else
            wShape = wi + offx
            xShape = xi - offx
        End If

        If offy >= 0 Then
            hShape = hi - offy
            yShape = yi
        Else
            hShape = hi + offy
            yShape = yi - offy
        End If

        ' Subtracts half the blur, rounded. A blur of 5 removes 3, so 490x390 becomes 487x387.
        wShape = Int(wShape - (p_ShadowBlur / 2 + 0.5))
        hShape = Int(hShape - (p_ShadowBlur / 2 + 0.5))
        '---------------------------------------------------------------------
        Dim alpha, rouge, vert, bleu, argb As Integer
        Dim bordercolor As Color
        Dim BorderThickness As Integer
        Dim dtmp As Double

        m_kernel.FindColorInPalette(p_BorderColor, dtmp, rouge, vert, bleu, argb, -1)
        ' The palette opacity is scaled from 0–1 to 0–255.
        alpha = dtmp * 255
        bordercolor = Color.FromArgb(alpha, rouge, vert, bleu)
        BorderThickness = p_BorderThickness
        ' A fully transparent border removes the inset, so the body reaches the shape's edge.
        If dtmp = 0 Then
            BorderThickness = 0
        End If

        Dim xObj, yObj, wObj, hObj As Integer
        xObj = xShape + BorderThickness
        yObj = yShape + BorderThickness
        wObj = wShape - BorderThickness * 2
        hObj = hShape - BorderThickness * 2

        '----------------------------------------------------------------------
        Dim pathShape As New GraphicsPath
        Dim pathInner As New GraphicsPath
        Dim pathInnerTrans As New GraphicsPath


        ' The body lies one pixel below the header inside the border. The defaults give x 1, y 32,
        ' width 485 and height 385 - 31 = 354.
        m_BodyX = xObj
        m_BodyY = yObj + m_HeaderHeight + 1
        m_BodyW = wObj
        m_BodyH = hObj - m_HeaderHeight - 1
        AddRoundRect(pathShape, xShape, yShape, wShape, hShape, p_ShapeRoundness)
        AddRoundRect(pathInner, xObj, yObj, wObj, hObj, p_ShapeRoundness)
        ' One pixel smaller than the inner path, for the clear step in DrawPath.
        AddRoundRect(pathInnerTrans, xObj + 1, yObj + 1, wObj - 2, hObj - 2, p_ShapeRoundness)
        Dim col1 As Color, col2 As Color
        m_kernel.FindColorInPalette(p_BodyGradientColor1, dtmp, rouge, vert, bleu, argb, -1)
        alpha = dtmp * 255
        col1 = Color.FromArgb(alpha, rouge, vert, bleu)
        m_kernel.FindColorInPalette(p_BodyGradientColor2, dtmp, rouge, vert, bleu, argb, -1)
        alpha = dtmp * 255
        col2 = Color.FromArgb(alpha, rouge, vert, bleu)

        Dim fcol1 As Color, fcol2 As Color
        m_kernel.FindColorInPalette(p_HeaderGradientColor1, dtmp, rouge, vert, bleu, argb, -1)
        alpha = dtmp * 255
        fcol1 = Color.FromArgb(alpha, rouge, vert, bleu)
        m_kernel.FindColorInPalette(p_HeaderGradientColor2, dtmp, rouge, vert, bleu, argb, -1)
        alpha = dtmp * 255
        fcol2 = Color.FromArgb(alpha, rouge, vert, bleu)

        ' Gradients span one pixel more than the inner area so the last row and column get the end
        ' color. The header gradient covers only the header height.
        Dim brushInner As Brush = GetBrush(p_BodyGradientStyle, col1, col2, xObj, yObj, wObj + 1, hObj + 1)
        Dim brushHeader As Brush = GetBrush(p_HeaderGradientStyle, fcol1, fcol2, xObj, yObj, wObj + 1, p_HeaderHeight + 1)

        Dim col3 As Color
        m_kernel.FindColorInPalette(p_ShadowColor, dtmp, rouge, vert, bleu, argb, -1)
        alpha = dtmp * 255
        col3 = Color.FromArgb(alpha, rouge, vert, bleu)
        Dim brushFrame As New SolidBrush(bordercolor)
        Dim btm As Bitmap = BuildObjectPathAndShadow(pathShape, pathInner, pathInnerTrans, wi, hi, offx, offy, col3, p_ShadowBlur, brushFrame, _
        brushInner, True, yObj, p_HeaderHeight, brushHeader, BorderThickness, forweb)
        pathShape.Dispose()
        pathInner.Dispose()
        pathInnerTrans.Dispose()
        brushInner.Dispose()
        brushHeader.Dispose()
        brushFrame.Dispose()
        Return btm
    End Function


    ''' <summary>
    ''' Creates three locked, transparent page canvases with numbered default titles, shows the
    ''' first and rebuilds. If a canvas cannot be created, the sub exits and pages made earlier in
    ''' this call stay as children without a rebuild.
    ''' </summary>
    Public Sub AddNewTab()
        Dim pageToActivate As String = Nothing
        Dim i As Integer
        For i = 0 To 2
            Dim chainetmp As String = Me.m_kernel.AddObjectNoDlgDim0("LMCanvas")
            Dim obj As LMHypKernelWrp11.CLMObject
            Dim objObj As Object = obj
            m_kernel.GetObjectFromName(chainetmp, objObj)
            obj = objObj
            If obj Is Nothing Then
                Exit Sub
            End If
            Me.m_objectwrp.AddChild(chainetmp)
            obj.Lock = True
            Dim tmpcanvas As OBJCanvas = Me.m_kernelmanage.GetManageObjectFromName(Me.m_kernel, chainetmp)
            tmpcanvas.m_BackgroundColor1 = "ARGB:00FFFFFF"
            Dim tab As New CTab
            tab.title = m_ResMan.GetString("RES_SECTION") & " " & (i + 1).ToString
            tabs.Add(tab)
            ' Remembers the first new page as the one to show.
            If pageToActivate Is Nothing Then
                pageToActivate = chainetmp
            End If
        Next
        ' Hides that page first. Otherwise selectTab would find it already selected, return early
        ' and leave the other new pages visible.
        Me.m_kernel.SetEditVisibleStateToObject(pageToActivate, 0)

        selectTab(pageToActivate)

        ReGenerate()

    End Sub

    ''' <summary>
    ''' Name of the first edit-visible child, or an empty string when none is visible. This is how
    ''' the editor tracks the current tab.
    ''' </summary>
    Public Function getSelectedTabName() As String
        Dim childNames() As String

        Me.m_objectwrp.GetChildsName(childNames)
        Dim i As Integer
        For i = 0 To childNames.Length - 1
            Dim strChildName As String = childNames(i)
            Dim lObject As LMHypKernelWrp11.CLMObject

            Dim objObj As Object = lObject
            m_kernel.GetObjectFromName(strChildName, objObj)
            lObject = objObj

            If (lObject.IsEditVisible()) Then
                Return strChildName
            End If
        Next

        Return ""
    End Function
    ''' <summary>
    ''' Position of the first edit-visible child, or -1, which matches the tab index because tabs
    ''' and children share their order.
    ''' </summary>
    Public Function getSelectedTabIndex() As Integer
        Dim childNames() As String

        m_objectwrp.GetChildsName(childNames)
        Dim i As Integer
        For i = 0 To childNames.Length - 1
            Dim strChildName As String = childNames(i)
            Dim lObject As LMHypKernelWrp11.CLMObject

            Dim objObj As Object = lObject
            m_kernel.GetObjectFromName(strChildName, objObj)
            lObject = objObj

            If (lObject.IsEditVisible()) Then
                Return i
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Moves and resizes every child whose geometry differs from the body rectangle of the last
    ''' render, then calls ReflectSizeChange for it. Children already in place are left alone.
    ''' </summary>
    Private Sub maximizeChildren()
        Dim childNames() As String
        m_objectwrp.GetChildsName(childNames)
        Dim i As Integer
        For i = 0 To childNames.Length - 1
            Dim strChildName As String = childNames(i)
            Dim lObject As LMHypKernelWrp11.CLMObject

            Dim objObj As Object = lObject
            m_kernel.GetObjectFromName(strChildName, objObj)
            lObject = objObj

            If (lObject Is Nothing) Then Continue For
            If ((Not lObject.x = m_BodyX) Or (Not lObject.y = m_BodyY) Or (Not lObject.w = m_BodyW) Or (Not lObject.h = m_BodyH)) Then
                lObject.SetXYWH(m_BodyX, m_BodyY, m_BodyW, m_BodyH, True)
                m_kernel.ReflectSizeChange(strChildName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies each tab's title onto the canvas at the same index. The tabs list must be at least as
    ''' long as the child list.
    ''' </summary>
    Private Sub SetTitles()
        Dim mcanvas As OBJCanvas = Nothing

        Dim childNames() As String
        m_objectwrp.GetChildsName(childNames)
        Dim i As Integer
        For i = 0 To childNames.Length - 1
            mcanvas = m_kernelmanage.GetManageObjectFromName(m_kernel, childNames(i))
            mcanvas.m_Title = tabs(i).title
        Next

    End Sub

    ''' <summary>
    ''' Makes the named page the only edit-visible child and the kernel's active parent. The
    ''' visibility changes are bracketed by UndoPropertyMarkBegin and UndoPropertyMarkEnd.
    ''' </summary>
    Public Sub selectTab(ByVal tabObjName As String)
        ' The current tab is the first visible child, so this return also fires while several
        ' children are visible if the target is the first of them.
        If tabObjName = getSelectedTabName() Then
            Return
        End If

        m_kernel.UndoPropertyMarkBegin(False)
        Dim lCurrentObject As LMHypKernelWrp11.CLMObject
        Dim objObj As Object = lCurrentObject
        m_kernel.GetObjectFromName(tabObjName, objObj)
        lCurrentObject = objObj
        If (Not lCurrentObject Is Nothing) Then

            ' The target is shown before the others are hidden, and only when it exists.
            m_kernel.SetEditVisibleStateToObject(tabObjName, 1)

            m_kernel.ActiveParent = tabObjName
            Dim childNames() As String
            m_objectwrp.GetChildsName(childNames)
            Dim i As Integer
            For i = 0 To childNames.Length - 1
                Dim strChildName As String = childNames(i)
                If Not (strChildName = tabObjName) Then

                    Dim lObjectTMP As LMHypKernelWrp11.CLMObject

                    objObj = lObjectTMP
                    m_kernel.GetObjectFromName(strChildName, objObj)
                    lObjectTMP = objObj

                    If (Not lObjectTMP Is Nothing) Then

                        m_kernel.SetEditVisibleStateToObject(strChildName, 0)

                    End If
                End If
            Next
        End If
        m_kernel.UndoPropertyMarkEnd(False)

    End Sub

    ''' <summary>
    ''' Managed canvas of the page currently shown, or Nothing when no child is visible.
    ''' </summary>
    Public Function GetCurrentCanvas() As OBJCanvas
        Dim SelectedTab As String = getSelectedTabName()

        If (SelectedTab = "") Then Return Nothing

        Return m_kernelmanage.GetManageObjectFromName(m_kernel, SelectedTab)
    End Function

    ''' <summary>
    ''' Applies the six color entries from the JSON property bag after the base class applies its
    ''' own. An entry that is NULL or empty keeps the current color. All entries are read before any
    ''' field is assigned, so if a read throws, none of the six fields change.
    ''' </summary>
    Protected Overrides Sub ApplyPropertyBagToObject(ByRef jsonDataContent As LitJson.JsonData)
        MyBase.ApplyPropertyBagToObject(jsonDataContent)

        Dim strBasicColor1 As String = ""
        Dim strBasicColor2 As String = ""
        Dim strFrameColor1 As String = ""
        Dim strFrameColor2 As String = ""
        Dim strHoverColor1 As String = ""
        Dim strHoverColor2 As String = ""
        Try
            If (CType(jsonDataContent.Item("BodyColor1"), String) <> "NULL") Then
                strBasicColor1 = CType(jsonDataContent.Item("BodyColor1"), String)
            End If

            If (CType(jsonDataContent.Item("BodyColor2"), String) <> "NULL") Then
                strBasicColor2 = CType(jsonDataContent.Item("BodyColor2"), String)
            End If

            If (CType(jsonDataContent.Item("HeaderColor1"), String) <> "NULL") Then
                strFrameColor1 = CType(jsonDataContent.Item("HeaderColor1"), String)
            End If

            If (CType(jsonDataContent.Item("HeaderColor2"), String) <> "NULL") Then
                strFrameColor2 = CType(jsonDataContent.Item("HeaderColor2"), String)
            End If

            If (CType(jsonDataContent.Item("HoverColor1"), String) <> "NULL") Then
                strHoverColor1 = CType(jsonDataContent.Item("HoverColor1"), String)
            End If

            If (CType(jsonDataContent.Item("HoverColor2"), String) <> "NULL") Then
                strHoverColor2 = CType(jsonDataContent.Item("HoverColor2"), String)
            End If

            If (strBasicColor1 <> "") Then
                m_BodyGradientColor1 = strBasicColor1
            End If

            If (strBasicColor2 <> "") Then
                m_BodyGradientColor2 = strBasicColor2
            End If

            If (strFrameColor1 <> "") Then
                m_HeaderGradientColor1 = strFrameColor1
            End If

            If (strFrameColor2 <> "") Then
                m_HeaderGradientColor2 = strFrameColor2
            End If

            If (strHoverColor1 <> "") Then
                m_HoverGradientColor1 = strHoverColor1
            End If

            If (strHoverColor2 <> "") Then
                m_HoverGradientColor2 = strHoverColor2
            End If
        Catch
        End Try
    End Sub
End Class
