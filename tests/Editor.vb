''' <summary>The editor's part in the tests: the stand-in kernel creates and joins the plug-in.</summary>
Module Editor
    Public Function NewTabCtl(ByVal kernel As CLMKernel, Optional ByVal addTabs As Boolean = True) As OBJTabCtl
        Dim tabctl As OBJTabCtl = Managed(kernel, kernel.AddObjectNoDlgDim0("LMTabCtl"))
        If addTabs Then tabctl.AddNewTab()
        Return tabctl
    End Function

    Public Function Managed(ByVal kernel As CLMKernel, ByVal name As String) As Object
        Return New KernManage.CKernelManage().GetManageObjectFromName(kernel, name)
    End Function

    Public Function Pages(ByVal tabctl As OBJTabCtl) As CLMObject()
        Return tabctl.m_objectwrp.Children.ToArray()
    End Function
End Module
