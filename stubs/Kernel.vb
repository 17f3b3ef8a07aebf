' Stand-in for the web-page editor's kernel and its object wrappers (LMHypKernelWrp11). The editor is
' a host program that cannot be had here; this holds the document's objects by name and does the
' small part of the editor's work that LMTabCtl and the example host call, nothing more.
Imports KernelManageObject

Namespace LMHypKernelWrp11

    Public Class CLMKernel
        ''' <summary>Raised by ReflectPropertyChange, ReflectSizeChange and RaiseEventObjectMoved.</summary>
        Public Event Changed(ByVal name As String)

        ''' <summary>Top-level and child objects of the document, in creation order.</summary>
        Public ReadOnly Objects As New List(Of CLMObject)
        Public ReadOnly Selected As New List(Of String)
        Public ActiveParent As String = ""
        ''' <summary>Folder that relative file paths of the document are read from.</summary>
        Public DocumentFolder As String = Environment.CurrentDirectory
        ''' <summary>The HTML page being published.</summary>
        Public CurrentHTMLName As String = ""
        Public Language As String = "en-US"
        ''' <summary>The editor's undo is not rebuilt: pushes are only counted.</summary>
        Public UndoPushes As Integer
        Public UndoStopped As Boolean
        Public ReadOnly Palette As New Dictionary(Of String, String) From {
            {"GlobalColor1", "ARGB:FFFFFFFF"}, {"GlobalColor2", "ARGB:FFC8D2E6"}, {"GlobalSelect", "ARGB:FF6A8CC8"}}

        ''' <summary>
        ''' Creates an object of kind dllname (class OBJxxx of namespace LMxxx) with a new unique name.
        ''' Returns "" for an unknown kind.
        ''' </summary>
        Public Function AddObjectNoDlgDim0(ByVal dllname As String) As String
            Dim t As Type = FindManagedType(dllname)
            If t Is Nothing Then Return ""
            Dim n As Integer = 1
            While Find(dllname & n) IsNot Nothing
                n += 1
            End While
            Dim obj As New CLMObject(Me, dllname & n, dllname)
            obj.managed = CType(Activator.CreateInstance(t), CLMManageObject)
            Objects.Add(obj)
            obj.managed.Init(obj)
            obj.managed.GetDefaultWH(obj.w, obj.h)
            Return obj.objectname
        End Function

        Private Shared Function FindManagedType(ByVal dllname As String) As Type
            If dllname Is Nothing OrElse Not dllname.StartsWith("LM", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Dim fullname As String = dllname & ".OBJ" & dllname.Substring(2)
            For Each asm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                Try
                    Dim t As Type = asm.GetType(fullname, False, True)
                    If t IsNot Nothing Then Return t
                Catch
                End Try
            Next
            ' As the editor loads its plug-ins: the assembly named after the kind.
            Try
                Return Reflection.Assembly.Load(dllname).GetType(fullname, False, True)
            Catch
                Return Nothing
            End Try
        End Function

        Public Function Find(ByVal name As String) As CLMObject
            Return Objects.FirstOrDefault(Function(o) o.objectname = name)
        End Function

        Public Sub GetObjectFromName(ByVal name As String, ByRef obj As Object)
            obj = Find(name)
        End Sub

        Public Sub SetEditVisibleStateToObject(ByVal name As String, ByVal state As Integer)
            Dim obj As CLMObject = Find(name)
            If obj IsNot Nothing Then obj.EditVisible = (state <> 0)
        End Sub

        Public Sub SelectObjectByName(ByVal name As String)
            Selected.Clear()
            If Find(name) IsNot Nothing Then Selected.Add(name)
        End Sub

        Public Sub UnSelectAll()
            Selected.Clear()
        End Sub

        ''' <summary>Removes the selected objects and their children from the document.</summary>
        Public Sub DeleteSelectObjets()
            For Each name As String In Selected.ToArray()
                Dim obj As CLMObject = Find(name)
                If obj Is Nothing Then Continue For
                If obj.Parent IsNot Nothing Then obj.Parent.Children.Remove(obj)
                RemoveTree(obj)
            Next
            Selected.Clear()
        End Sub

        Private Sub RemoveTree(ByVal obj As CLMObject)
            For Each child As CLMObject In obj.Children
                RemoveTree(child)
            Next
            Objects.Remove(obj)
        End Sub

        ''' <summary>Moves a child one place towards the start of its parent's child list.</summary>
        Public Sub ZorderUP(ByVal name As String)
            MoveInParent(name, -1)
        End Sub

        ''' <summary>Moves a child one place towards the end of its parent's child list.</summary>
        Public Sub ZorderDOWN(ByVal name As String)
            MoveInParent(name, 1)
        End Sub

        Private Sub MoveInParent(ByVal name As String, ByVal delta As Integer)
            Dim obj As CLMObject = Find(name)
            If obj Is Nothing OrElse obj.Parent Is Nothing Then Return
            Dim list As List(Of CLMObject) = obj.Parent.Children
            Dim i As Integer = list.IndexOf(obj)
            If i + delta < 0 OrElse i + delta >= list.Count Then Return
            list.RemoveAt(i)
            list.Insert(i + delta, obj)
        End Sub

        ''' <summary>
        ''' Resolves an "ARGB:AARRGGBB" string or a palette name: opacity = A / 255, then R, G, B and
        ''' the colour as one ARGB Integer. An unknown name gives a transparent black.
        ''' </summary>
        Public Sub FindColorInPalette(ByVal name As String, ByRef opacity As Double, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer, ByRef argb As Integer, ByVal mode As Integer)
            Dim value As String = Nothing
            If name IsNot Nothing AndAlso Not Palette.TryGetValue(name, value) Then value = name
            argb = 0
            If value IsNot Nothing AndAlso value.StartsWith("ARGB:", StringComparison.OrdinalIgnoreCase) AndAlso value.Length = 13 Then
                argb = Convert.ToInt32(value.Substring(5), 16)
            End If
            Dim c As Color = Color.FromArgb(argb)
            opacity = c.A / 255
            r = c.R
            g = c.G
            b = c.B
        End Sub

        Public Function FileToAbsolutePath(ByVal path As String) As String
            Return IO.Path.GetFullPath(IO.Path.Combine(DocumentFolder, path))
        End Function

        ''' <summary>A file path made relative to the folder of the page being published, with / separators.</summary>
        Public Function FileToRelatifPathWeb(ByVal path As String) As String
            Dim folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(CurrentHTMLName))
            Dim relative As Uri = New Uri(folder & IO.Path.DirectorySeparatorChar).MakeRelativeUri(New Uri(IO.Path.GetFullPath(path)))
            Return Uri.UnescapeDataString(relative.ToString())
        End Function

        Public Sub GetCurrentHTMLName(ByRef name As String)
            name = CurrentHTMLName
        End Sub

        Public Sub GetAppliactionLanguage(ByRef lang As String)
            lang = Language
        End Sub

        Public Sub ReflectPropertyChange(ByVal name As String)
            RaiseEvent Changed(name)
        End Sub

        Public Sub ReflectSizeChange(ByVal name As String)
            RaiseEvent Changed(name)
        End Sub

        Public Sub RaiseEventObjectMoved(ByVal i As Integer)
            RaiseEvent Changed("")
        End Sub

        Public Sub UndoStop()
            UndoStopped = True
        End Sub

        Public Sub UndoStart()
            UndoStopped = False
        End Sub

        Public Sub UndoPropertyMarkBegin(ByVal b As Boolean)
        End Sub

        Public Sub UndoPropertyMarkEnd(ByVal b As Boolean)
        End Sub

        Public Sub PushUndoModifyObject(ByVal obj As CLMObject, ByVal b As Boolean)
            If Not UndoStopped Then UndoPushes += 1
        End Sub
    End Class

    ''' <summary>An object of the document: geometry, flags, children and its managed plug-in object.</summary>
    Public Class CLMObject
        Public objectname As String
        Public dllname As String
        Public x, y, w, h As Integer
        Public Lock As Boolean
        Public floating As Integer = 1
        Public display As Integer = 1
        Public autoheight As Boolean
        Public IsCanBeParent As Boolean = True
        Public IsInitialyVisible As Boolean = True
        Public EditVisible As Boolean = True
        Public Parent As CLMObject
        Public ReadOnly Children As New List(Of CLMObject)
        Public ReadOnly Events As New Dictionary(Of String, String)
        Public managed As CLMManageObject
        Private ReadOnly m_kernel As CLMKernel

        Public Sub New(ByVal kernel As CLMKernel, ByVal name As String, ByVal kind As String)
            m_kernel = kernel
            objectname = name
            dllname = kind
        End Sub

        Public Sub SetXYWH(ByVal px As Integer, ByVal py As Integer, ByVal pw As Integer, ByVal ph As Integer, ByVal notify As Boolean)
            x = px
            y = py
            w = pw
            h = ph
        End Sub

        Public Function IsEditVisible() As Boolean
            Return EditVisible
        End Function

        ''' <summary>Moves that object under this one, at the end of the child list.</summary>
        Public Sub AddChild(ByVal name As String)
            Dim child As CLMObject = m_kernel.Find(name)
            If child Is Nothing Then Return
            If child.Parent IsNot Nothing Then child.Parent.Children.Remove(child)
            child.Parent = Me
            Children.Add(child)
        End Sub

        Public Sub GetChildsName(ByRef names() As String)
            names = Children.Select(Function(c) c.objectname).ToArray()
        End Sub

        Public Function ChildCount() As Integer
            Return Children.Count
        End Function

        Public Sub GetKernel(ByRef k As CLMKernel)
            k = m_kernel
        End Sub

        Public Sub GetEventsName(ByRef names() As String)
            names = Events.Keys.ToArray()
        End Sub

        Public Sub GetEventsDescription(ByRef descriptions() As String)
            descriptions = Events.Values.ToArray()
        End Sub
    End Class

End Namespace
