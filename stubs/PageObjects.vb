' Stand-in for the web-page editor's page canvas (LMCanvas) and iframe (LMIFrame) objects. The
' editor cannot be had here; these hold what LMTabCtl sets and reads, and write their CSS rule.
Imports KernelManageObject
Imports LMHypKernelWrp11

Namespace LMCanvas

    Public Delegate Function ExportCSSObjectHook(ByVal obj As OBJCanvas, ByVal fio As KernFileIO.KernFileIO, ByRef strCSSObj As String, ByRef strCSSFrame As String, ByVal userid As String, ByVal zindex As Integer, ByVal visible As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean

    Public Class OBJCanvas
        Inherits CLMManageObject

        Public m_Title As String = ""
        Public m_BackgroundColor1 As String = "GlobalColor1"
        ''' <summary>When set, ExportCSSObject calls it instead of BaseExportCSSObject.</summary>
        Public FctOverwriteExportCSSObject As ExportCSSObjectHook

        Public ReadOnly Property m_objectwrp() As CLMObject
            Get
                Return m_privateobjectwrp
            End Get
        End Property

        ''' <summary>A CSS background declaration from m_BackgroundColor1.</summary>
        Public Function GetBackgroundColor() As String
            Dim kernel As CLMKernel = Nothing
            m_objectwrp.GetKernel(kernel)
            Dim opacity As Double, r, g, b, argb As Integer
            kernel.FindColorInPalette(m_BackgroundColor1, opacity, r, g, b, argb, 0)
            Return "background-color:rgba(" & r & "," & g & "," & b & "," & opacity.ToString(Globalization.CultureInfo.InvariantCulture) & ");"
        End Function

        Public Overrides Function ExportCSSObject(ByVal fio As KernFileIO.KernFileIO, ByVal strCSSObj As String, ByVal strCSSFrame As String, ByVal userid As String, ByVal zindex As Integer, ByVal visible As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
            If FctOverwriteExportCSSObject IsNot Nothing Then
                Return FctOverwriteExportCSSObject(Me, fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
            End If
            Return BaseExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
        End Function

        ''' <summary>Writes the canvas's CSS rule.</summary>
        Public Function BaseExportCSSObject(ByVal fio As KernFileIO.KernFileIO, ByVal strCSSObj As String, ByVal strCSSFrame As String, ByVal userid As String, ByVal zindex As Integer, ByVal visible As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
            Return MyBase.ExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
        End Function
    End Class

End Namespace

Namespace LMIFrame

    Public Class OBJIFrame
        Inherits CLMManageObject

        ''' <summary>The page the iframe shows: a URL or a file path.</summary>
        Public m_src As String = ""
    End Class

End Namespace
