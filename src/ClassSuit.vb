' Holds one color, three bitmaps (Icon, Icon_r, SmallIcon) and an integer Coloris as a single
' bundle. The constructor fills all five at once, and each value can then be read or replaced
' through its matching property.
Option Strict Off
Option Explicit On 

Imports System.Drawing

Public Class ClassSuit
    Dim iColor As Color
    Dim iIcon As Bitmap
    Dim iIcon_r As Bitmap
    Dim iSmallIcon As Bitmap
    Dim iColoris As Integer

    ''' <summary>
    ''' Arguments are stored exactly as passed, with no checks, so Nothing bitmaps are accepted.
    ''' Bitmaps are reference types and are not copied, so the caller and this object share the same
    ''' images.
    ''' </summary>
    Sub New(ByVal wColor As Color, ByVal wIcon As Bitmap, ByVal wIcon_r As Bitmap, ByVal wSmallIcon As Bitmap, ByVal wColoris As Integer)
        iColor = wColor
        iIcon = wIcon
        iIcon_r = wIcon_r
        iSmallIcon = wSmallIcon
        iColoris = wColoris
    End Sub

    ''' <summary>
    ''' No range is enforced, so any Integer is kept.
    ''' </summary>
    Property Coloris() As Integer
        Get
            Return iColoris
        End Get
        Set(ByVal Value As Integer)
            iColoris = Value
        End Set
    End Property

    Property Color() As Color
        Get
            Return iColor
        End Get
        Set(ByVal Value As Color)
            iColor = Value
        End Set
    End Property

    Property Icon() As Bitmap
        Get
            Return iIcon
        End Get
        Set(ByVal Value As Bitmap)
            iIcon = Value
        End Set
    End Property

    Property Icon_r() As Bitmap
        Get
            Return iIcon_r
        End Get
        Set(ByVal Value As Bitmap)
            iIcon_r = Value
        End Set
    End Property

    Property SmallIcon() As Bitmap
        Get
            Return iSmallIcon
        End Get
        Set(ByVal Value As Bitmap)
            iSmallIcon = Value
        End Set
    End Property

End Class
