' Stand-in for the web-page editor's managed-object base classes (KernelManageObject, KernManage).
' The editor cannot be had here; these give the plain base behaviour that a plug-in object overrides.
Imports LMHypKernelWrp11

Namespace KernelManageObject

    Public Class CLMManageObject
        ''' <summary>The object's wrapper in the document (a CLMObject).</summary>
        Public m_privateobjectwrp As Object
        Public SupportsApparition As Boolean
        ''' <summary>Settings panels shared by all objects, keyed by dllname.</summary>
        Public Shared m_tabelems As New Dictionary(Of String, Object)
        Public PaddingLeft, PaddingTop, PaddingRight, PaddingBottom As Integer

        Public Overridable Sub Init(ByVal objet As Object)
            m_privateobjectwrp = objet
        End Sub

        Public Overridable ReadOnly Property ObjectName() As String
            Get
                If m_privateobjectwrp Is Nothing Then Return ""
                Return m_privateobjectwrp.objectname
            End Get
        End Property

        Public Overridable Function OnActivated() As Boolean
            Return False
        End Function

        Public Overridable Function Load(ByVal fio As KernFileIO.KernFileIO) As Boolean
            Return True
        End Function

        Public Overridable Function Save(ByVal fio As KernFileIO.KernFileIO) As Boolean
            Return True
        End Function

        Public Overridable Sub PreSave()
        End Sub

        Public Overridable Function SetPageMarkerTag() As String
            Return ""
        End Function

        Public Overridable Sub Draw(ByVal graf As Graphics, ByVal xi As Integer, ByVal yi As Integer, ByVal wi As Integer, ByVal hi As Integer)
        End Sub

        Public Overridable Sub DrawThumbnail(ByVal graf As Graphics, ByVal wi As Integer, ByVal hi As Integer)
        End Sub

        ''' <summary>Writes the object's CSS rule as the editor made it.</summary>
        Public Overridable Function ExportCSSObject(ByVal fio As KernFileIO.KernFileIO, ByVal strCSSObj As String, ByVal strCSSFrame As String, ByVal userid As String, ByVal zindex As Integer, ByVal visible As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
            If Not String.IsNullOrEmpty(strCSSObj) Then fio.WriteString(strCSSObj)
            Return True
        End Function

        Public Overridable Function ExportHTMLLayoutObjectPre(ByVal fio As KernFileIO.KernFileIO, ByVal strFrameStart As String, ByVal strFrameEnd As String, ByVal alt As String, ByVal userid As String, ByRef tab As Integer) As Boolean
            Return True
        End Function

        Public Overridable Function ExportHTMLLayoutObjectNext(ByVal fio As KernFileIO.KernFileIO, ByVal strFrameEnd As String, ByRef tab As Integer) As Boolean
            Return True
        End Function

        Public Overridable Function ExportToDHTML(ByVal fio As KernFileIO.KernFileIO, ByVal userid As String, ByVal strBaseParam As String) As Boolean
            Return True
        End Function

        Public Overridable Function GetPresetName() As String
            Return ""
        End Function

        Public Overridable Sub ReGenerate()
        End Sub

        Public Overridable Function GetInfo() As String
            Return ""
        End Function

        Public Overridable Function GetPropertyClass() As Object
            Return Nothing
        End Function

        Public Overridable Sub ShowTabElement(ByVal tab As TabPage)
        End Sub

        Public Overridable Sub SetTabOptions(ByVal tab As Object)
        End Sub

        Public Overridable Sub SetTabActions(ByVal tab As Object)
        End Sub

        Public Overridable Sub SetTabRollOver(ByVal tab As Object)
        End Sub

        Public Overridable Function GetTabLink(ByVal tab As Object) As Object
            Return Nothing
        End Function

        Public Overridable Sub SetTabPosition(ByVal tab As Object)
        End Sub

        Public Overridable Sub CopyFrom(ByVal obj As CLMManageObject)
        End Sub

        Public Overridable Sub GetDefaultWH(ByRef w As Integer, ByRef h As Integer)
            w = 100
            h = 100
        End Sub

        Public Sub GetPadding(ByRef l As Integer, ByRef t As Integer, ByRef r As Integer, ByRef b As Integer)
            l = PaddingLeft
            t = PaddingTop
            r = PaddingRight
            b = PaddingBottom
        End Sub

        Public Function GetPaddingCSSString() As String
            Return "padding:" & PaddingTop & "px " & PaddingRight & "px " & PaddingBottom & "px " & PaddingLeft & "px;"
        End Function

        ''' <summary>The editor's entry for a JSON property bag (text).</summary>
        Public Sub ApplyPropertyBag(ByVal json As String)
            Dim data As LitJson.JsonData = LitJson.JsonMapper.ToObject(json)
            ApplyPropertyBagToObject(data)
        End Sub

        Protected Overridable Sub ApplyPropertyBagToObject(ByRef jsonDataContent As LitJson.JsonData)
        End Sub
    End Class

    ''' <summary>Base of an object's property class, bound to its wrapper.</summary>
    Public Class ClassBasePropertiesObject
        Public m_objectbase As CLMObject

        Public Sub SetObjectBase(ByVal objet As CLMObject)
            m_objectbase = objet
        End Sub
    End Class

End Namespace

Namespace KernManage

    Public Class CKernelManage
        ''' <summary>The managed plug-in object of that object, or Nothing.</summary>
        Public Function GetManageObjectFromName(ByVal kernel As CLMKernel, ByVal name As String) As KernelManageObject.CLMManageObject
            Dim obj As CLMObject = kernel.Find(name)
            If obj Is Nothing Then Return Nothing
            Return obj.managed
        End Function
    End Class

End Namespace
