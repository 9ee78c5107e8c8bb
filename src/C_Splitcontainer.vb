' Provides a SplitContainer with fixed layout defaults, paint overrides guarded against re-entry,
' and a helper that installs a blank white, screen-sized bitmap as the background image.
Namespace WinDipoles
Public Class C_SplitContainer : Inherits SplitContainer
    ''' <summary>
    ''' Anchored on all four sides so it resizes with its parent; horizontal orientation places
    ''' Panel1 above Panel2.
    ''' </summary>
    Sub New()
        ' 
        ' C_SplitContainer1
        ' 
        Me.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or
            AnchorStyles.Left Or AnchorStyles.Right
        Me.BorderStyle = BorderStyle.Fixed3D
        Me.Location = New Point(0, 396)
        Me.Name = "SplitContainer1"
        Me.Orientation = Orientation.Horizontal
        Me.Panel1.AutoScroll = True
        Me.Panel1.AutoScrollMargin = New Size(20, 20)
        Me.Panel1.AutoScrollMinSize = New Size(10, 10)
        Me.Panel1.BackgroundImageLayout = ImageLayout.None
        Me.Size = New Size(748, 213)
        Me.SplitterDistance = 106
        Me.SplitterWidth = 10
        Me.TabIndex = 0
    End Sub

    Private ppix, ppiy As Single

    ''' <summary>
    ''' The Static flag persists per instance; a nested call made while base painting is running
    ''' returns without painting.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Static inAction As Boolean = False
        If inAction Then Exit Sub
        inAction = True
        MyBase.OnPaintBackground(e)
        inAction = False
    End Sub

    Protected Overrides Sub OnBackColorChanged(e As EventArgs)
        Static inAction As Boolean = False
        If inAction Then Exit Sub
        inAction = True
        MyBase.OnBackColorChanged(e)
        inAction = False
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Static inAction As Boolean = False
        If inAction Then Exit Sub
        inAction = True
        MyBase.OnPaint(e)

        inAction = False
    End Sub

    Sub bgImage()
        ' Does nothing while ppix·ppiy is zero.
        If ppix * ppiy = 0 Then Exit Sub
        Static inAction As Boolean = False
        If inAction Then Exit Sub
        inAction = True

        ' The bitmap takes the size of the screen containing point (0,0).
        Dim w = Screen.GetBounds(New Point()).Width, h = Screen.GetBounds(New Point()).Height
        Dim bm As Bitmap = New Bitmap(w, h)
        Dim g8 As Graphics = Graphics.FromImage(bm)
        g8.Clear(Color.White)


        Me.BackgroundImage = bm
        inAction = False
    End Sub
End Class
End Namespace
