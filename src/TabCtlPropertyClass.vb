' Holds property state for a tab control: the base class gets the generic object, and the managed
' object is kept typed as OBJTabCtl.
Imports System.Resources
Imports KernelManageObject
Imports LMHypKernelWrp11
Imports LMWebCreatorKernelRes11


Public Class TabCtlPropertyClass
    Inherits ClassBasePropertiesObject

    Private m_tabctl As OBJTabCtl = Nothing
    ''' <summary>
    ''' VB bounds are inclusive, so this holds six strings, indexes 0 to 5.
    ''' </summary>
    Public m_ResGradientStyle(5) As String
    Public m_ResMan As New ResourceManager("LMTabCtl.strings", MyBase.GetType().Assembly)

    Public Sub New(ByVal objet As CLMObject, ByVal manobjet As CLMManageObject)
        MyBase.SetObjectBase(objet)
        ' DirectCast throws InvalidCastException unless manobjet is an OBJTabCtl.
        m_tabctl = DirectCast(manobjet, OBJTabCtl)
    End Sub

End Class
