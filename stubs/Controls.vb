' Stand-in for the web-page editor's helper library and controls (LMWebCreatorKernelRes11,
' LMUtilRes11). The editor cannot be had here; these do the small part of the work that LMTabCtl's
' code and its settings panel call.
Imports LMHypKernelWrp11

Namespace LMWebCreatorKernelRes11

    Public Class VBHelpers
        ''' <summary>A URL (scheme://...) rather than a file path.</summary>
        Public Shared Function IsExternalLink(ByVal path As String) As Boolean
            Dim u As Uri = Nothing
            Return Uri.TryCreate(path, UriKind.Absolute, u) AndAlso Not u.IsFile
        End Function

        ''' <summary>
        ''' Keeps finalPng if it holds the same bytes as tmpPng, else moves tmpPng over it; tmpPng is
        ''' gone afterwards. Returns finalPng's path relative to the page being published.
        ''' </summary>
        Public Function OptimiseFileCompare(ByVal kernel As CLMKernel, ByVal finalPng As String, ByVal tmpPng As String) As String
            If File.Exists(tmpPng) Then
                If Not (File.Exists(finalPng) AndAlso File.ReadAllBytes(finalPng).SequenceEqual(File.ReadAllBytes(tmpPng))) Then
                    File.Copy(tmpPng, finalPng, True)
                End If
                File.Delete(tmpPng)
            End If
            Return kernel.FileToRelatifPathWeb(finalPng)
        End Function

        ''' <summary>Applies the editor's look to the controls: the stand-in keeps the system look.</summary>
        Public Shared Sub LMInitControls(ByVal controls As Control.ControlCollection, ByVal kernel As CLMKernel)
        End Sub
    End Class

    Public Class ClassOpenFile
        Public m_kernel As CLMKernel
    End Class

    Public Class Util
    End Class

    ''' <summary>
    ''' A colour chooser: its Text as a label, then a list of the kernel's palette colours that also
    ''' takes a typed ARGB:AARRGGBB. Choosing a colour raises SettingChanged.
    ''' </summary>
    Public Class UCLibColorCombo
        Inherits UserControl

        Public Event SettingChanged()
        Public CheckBoxTrans As Boolean
        Public HideTrans As Boolean
        Public NoPalette As Boolean
        Private ReadOnly m_label As New Label With {.AutoSize = True, .Top = 3}
        Private ReadOnly m_combo As New ComboBox
        Private m_couleur As String = ""
        Private m_filling As Boolean

        Public Sub New()
            Height = 24
            Controls.Add(m_label)
            Controls.Add(m_combo)
            AddHandler m_combo.SelectedIndexChanged, AddressOf Chosen
            AddHandler m_combo.Leave, AddressOf Chosen
            AddHandler m_combo.KeyUp, Sub(s, e) If e.KeyCode = Keys.Enter Then Chosen(s, e)
        End Sub

        Public Overrides Property Text() As String
            Get
                Return m_label.Text
            End Get
            Set(ByVal value As String)
                m_label.Text = value
            End Set
        End Property

        Public Property LabelOffsetX() As Integer
            Get
                Return m_label.Left
            End Get
            Set(ByVal value As Integer)
                m_label.Left = value
            End Set
        End Property

        Public Property ComboOffsetX() As Integer
            Get
                Return m_combo.Left
            End Get
            Set(ByVal value As Integer)
                m_combo.Left = value
                OnResize(EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The chosen colour: a palette name or an ARGB:AARRGGBB string.</summary>
        Public Property Couleur() As String
            Get
                Return m_couleur
            End Get
            Set(ByVal value As String)
                m_couleur = value
                m_filling = True
                If Not m_combo.Items.Contains(value) Then m_combo.Items.Add(value)
                m_combo.SelectedItem = value
                m_filling = False
            End Set
        End Property

        ''' <summary>Fills the list from the kernel's palette unless NoPalette.</summary>
        Public Sub Init(ByVal kernel As CLMKernel)
            m_filling = True
            m_combo.Items.Clear()
            If Not NoPalette Then
                For Each name As String In kernel.Palette.Keys
                    m_combo.Items.Add(name)
                Next
            End If
            m_filling = False
            Couleur = m_couleur
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            m_combo.Width = Math.Max(40, Width - m_combo.Left)
        End Sub

        Private Sub Chosen(ByVal sender As Object, ByVal e As EventArgs)
            If m_filling Then Return
            Dim value As String = m_combo.Text
            If value = m_couleur Then Return
            If m_combo.Items.Contains(value) OrElse System.Text.RegularExpressions.Regex.IsMatch(value, "^ARGB:[0-9A-Fa-f]{8}$") Then
                Couleur = value
                RaiseEvent SettingChanged()
            End If
        End Sub
    End Class

End Namespace

Namespace LMUtilRes11

    ''' <summary>A separator line.</summary>
    Public Class LMShadowLine
        Inherits Control

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim y As Integer = Height \ 2
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, y, Width, y)
            e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, y + 1, Width, y + 1)
        End Sub
    End Class

End Namespace
