' The example host's document: the object's kind, name and geometry, then the object's own record
' (Save/Load), then the number of its pages. And the published page: CSS, HTML body, script call.
Public Module Document
    ''' <summary>As the editor does when a tab control is dropped on the page.</summary>
    Public Function NewTabCtl(ByVal kernel As CLMKernel) As OBJTabCtl
        Dim tabctl As OBJTabCtl = Managed(kernel, kernel.AddObjectNoDlgDim0("LMTabCtl"))
        tabctl.m_objectwrp.SetXYWH(20, 20, tabctl.m_objectwrp.w, tabctl.m_objectwrp.h, False)
        tabctl.AddNewTab()
        Return tabctl
    End Function

    Public Function Managed(ByVal kernel As CLMKernel, ByVal name As String) As Object
        Return New KernManage.CKernelManage().GetManageObjectFromName(kernel, name)
    End Function

    Public Sub Save(ByVal tabctl As OBJTabCtl, ByVal path As String)
        Dim wrp As CLMObject = tabctl.m_objectwrp
        Dim fio As New KernFileIO.KernFileIO(path, True)
        fio.WriteString(wrp.dllname)
        fio.WriteString(wrp.objectname)
        fio.WriteString(wrp.x & " " & wrp.y & " " & wrp.w & " " & wrp.h)
        tabctl.Save(fio)
        fio.WriteString(wrp.ChildCount())
        fio.Close()
    End Sub

    ''' <summary>
    ''' Recreates the object and its locked pages (the editor restores the pages it saved itself,
    ''' the first one shown), then activates it, which builds the pages a record lists by path.
    ''' </summary>
    Public Function Open(ByVal kernel As CLMKernel, ByVal path As String) As OBJTabCtl
        kernel.DocumentFolder = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path))
        Dim fio As New KernFileIO.KernFileIO(path, False)
        Try
            Dim kind As String = Nothing, name As String = Nothing, geometry As String = Nothing, pages As String = Nothing
            fio.LoadStringW(kind)
            fio.LoadStringW(name)
            fio.LoadStringW(geometry)
            Dim tabctl As OBJTabCtl = TryCast(Managed(kernel, kernel.AddObjectNoDlgDim0(kind)), OBJTabCtl)
            If tabctl Is Nothing OrElse geometry Is Nothing Then Throw New InvalidDataException(path & ": not a tab control document")
            Dim g As Integer() = geometry.Split(" "c).Select(Function(v) CInt(v)).ToArray()
            tabctl.m_objectwrp.SetXYWH(g(0), g(1), g(2), g(3), False)
            If Not tabctl.Load(fio) Then Throw New InvalidDataException(path & ": the tab control's record is cut off or damaged")
            fio.LoadStringW(pages)
            For i As Integer = 1 To CInt(pages)
                Dim page As String = kernel.AddObjectNoDlgDim0("LMCanvas")
                tabctl.m_objectwrp.AddChild(page)
                kernel.Find(page).Lock = True
                kernel.SetEditVisibleStateToObject(page, If(i = 1, 1, 0))
            Next
            tabctl.OnActivated()
            Return tabctl
        Finally
            fio.Close()
        End Try
    End Function

    ''' <summary>The rule the editor gives an object in the page's CSS.</summary>
    Private Function CSSRule(ByVal obj As CLMObject, ByVal zindex As Integer) As String
        Return "#" & obj.objectname & " {position:absolute;left:" & obj.x & "px;top:" & obj.y & "px;width:" & obj.w & "px;height:" & obj.h & "px;overflow:hidden;display:block;z-index:" & zindex & ";}"
    End Function

    Public Sub Publish(ByVal kernel As CLMKernel, ByVal tabctl As OBJTabCtl, ByVal page As String)
        kernel.CurrentHTMLName = IO.Path.GetFullPath(page)
        Directory.CreateDirectory(IO.Path.GetDirectoryName(kernel.CurrentHTMLName))
        Dim wrp As CLMObject = tabctl.m_objectwrp
        Dim id As String = wrp.objectname
        Dim fio As New KernFileIO.KernFileIO(page, True)
        fio.WriteString("<!DOCTYPE html>")
        fio.WriteString("<html><head><meta charset='utf-8'><title>" & id & "</title>")
        fio.WriteString("<style>")
        tabctl.ExportCSSObject(fio, CSSRule(wrp, 1), "", id, 1, True, wrp.x, wrp.y, wrp.w, wrp.h)
        Dim zindex As Integer = 2
        For Each child As CLMObject In wrp.Children
            child.managed.ExportCSSObject(fio, CSSRule(child, zindex), "", child.objectname, zindex, child.IsInitialyVisible, child.x, child.y, child.w, child.h)
            zindex += 1
        Next
        fio.WriteString("</style>")
        fio.WriteString("</head><body>")
        Dim tab As Integer = 0
        tabctl.ExportHTMLLayoutObjectPre(fio, "", "", "", id, tab)
        For Each child As CLMObject In wrp.Children
            fio.WriteString("<div id='" & child.objectname & "'></div>")
        Next
        tabctl.ExportHTMLLayoutObjectNext(fio, "", tab)
        fio.WriteString("<script>")
        tabctl.ExportToDHTML(fio, id, "'" & id & "'")
        fio.WriteString("</script>")
        fio.WriteString("</body></html>")
        fio.Close()
    End Sub
End Module
