''' <summary>The editor's part in the tests: the example host's kernel and document code.</summary>
Module Editor
    Public Function NewTabCtl(ByVal kernel As CLMKernel, Optional ByVal addTabs As Boolean = True) As OBJTabCtl
        If addTabs Then Return Document.NewTabCtl(kernel)
        Return Managed(kernel, kernel.AddObjectNoDlgDim0("LMTabCtl"))
    End Function

    Public Function Pages(ByVal tabctl As OBJTabCtl) As CLMObject()
        Return tabctl.m_objectwrp.Children.ToArray()
    End Function
End Module

''' <summary>The user's part in the panel tests: finds the panel's controls and raises their events.</summary>
Module User
    Public Function Field(Of T As Control)(ByVal panel As Control, ByVal name As String) As T
        Return CType(panel.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Raise(ByVal ctrl As Control, ByVal onEvent As String, ByVal e As EventArgs)
        ctrl.GetType().GetMethod(onEvent, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(ctrl, {e})
    End Sub

    Public Sub Click(ByVal panel As Control, ByVal button As String)
        Raise(Field(Of Button)(panel, button), "OnClick", EventArgs.Empty)
    End Sub

    Public Sub Key(ByVal box As TextBox, ByVal k As Keys)
        Raise(box, "OnKeyUp", New KeyEventArgs(k))
    End Sub

    ''' <summary>Shows the settings panel as the editor does, in a properties TabPage.</summary>
    Public Function ShowPanel(ByVal tabctl As OBJTabCtl) As TabTabCtl
        Dim page As New TabPage
        tabctl.ShowTabElement(page)
        Return page.Controls.OfType(Of TabTabCtl).Single()
    End Function
End Module
