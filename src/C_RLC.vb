' Models one element of a circuit drawing (resistor, inductor, capacitor, straight or oblique
' wire, ground, source, text label, coupling link, or a two-, three- or four-port block) and keeps
' its geometry, value and selection state. Nuevo2 builds the geometry in coordinates local to the
' element from two canvas points, then moveTo places it by setting location. pinta, rctPinta,
' rctContienePt, mouseDown and dblClick all read that local geometry and offset it by location.
' aStrRLC writes the element as a CRLF-separated field list with an "ID;;" prefix, and ParseRLC
' reads the same field positions back. The shared helpers select, deselect and look up elements in
' Windipoles.vRLC(Windipoles.curCirc), and the value setter records undo steps through
' Windipoles.state.
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Math

Namespace WinDipoles
Public Class C_RLC


	Public Shared ptMax As New Point(0, 0)

	''' <summary>
	''' Backing field for tipo. It decides which branch Nuevo2, pinta, rctPinta and the value
	''' property take, so it must be set before Nuevo2 runs.
	''' </summary>
	Private tipo1 As enum_RLC
	''' <summary>
	''' True when both construction points share a Y coordinate. Link and multi-port blocks set it
	''' directly in Nuevo2 instead.
	''' </summary>
	Private bHoriz As Boolean
    ''' <summary>
    ''' -1 marks a value that has not been set yet; the value getter then replaces it with the last
    ''' value used for the same kind of element.
    ''' </summary>
    Private value1 As Double = -1
    Private bBlocked1 As Boolean
    Public panel1 As SplitterPanel
    Private grosor1 As Integer = 1
    ''' <summary>
    ''' Per-instance index used to build name ("RLC" + index). The first constructor takes it from
    ''' the shared counter indexG, and the copy constructor restores a saved one.
    ''' </summary>
    Private index As Integer
    Private Shared indexG As Integer

    Public fnt As System.Drawing.Font = New Font("Arial", 10.0!)

    Public Incr As Integer
    Public incrDb As Double
    Private loc As Point
    Private lblRct As Rectangle

    ''' <summary>
    ''' imgComp is the normal symbol and imgCompRed its selected variant. Only ground, source, link
    ''' and multi-port kinds get a red image; R, L and C show selection through the red pen and
    ''' brush alone.
    ''' </summary>
    Private imgComp As Image
    Private imgML As Image
    Private imgML2 As Image
    Private imgCompRed As Image
    ''' <summary>
    ''' rctComp is where the symbol image sits and rctML is the increment/decrement control, both in
    ''' local coordinates. rctValue is refreshed by pinta and used by dblClick to hit-test the value
    ''' text.
    ''' </summary>
    Public rctComp As Rectangle
    Public rctML As Rectangle
    Public rctML2 As Rectangle
    Public rctLinea As Rectangle
    ''' <summary>
    ''' ptLinea holds lead endpoints in local coordinates and ptL holds the inner points where leads
    ''' stop at the symbol. Link and multi-port kinds resize both arrays in Nuevo2.
    ''' </summary>
    Public ptLinea(1) As Point
    Private ptL(1) As Point
    Public rctValue As Rectangle
    Public bDrawOnlyValue As Boolean


    ''' <summary>
    ''' grosor reads grosor1, which is initialized earlier in declaration order, so this pen has
    ''' width 1. Changing grosor later does not update the pens.
    ''' </summary>
    Public blackPen As New Pen(Color.Black, grosor)
    Public greenPen As New Pen(Color.FromArgb(0, 200, 0), grosor)
    Public redPen As New Pen(Color.Red)
    Public brRed As New SolidBrush(Color.Red)
    Public brBlack As New SolidBrush(Color.Black)
    Private translate As Point
    Private group1 As enum_groupRLC = enum_groupRLC.common

    Public text As String
    Public name As String
    Public location1 As Point
    Private bDraw As Boolean = True
    Private rctInv As Rectangle
    Public bFixed As Boolean = True
    Public posMouse As Point
    Dim bDoBg As Boolean = True
    Friend ClientRectangle1 As Rectangle
    Public bSelected1 As Boolean = False 'las variables "bSelected" se van a tratar de deslectas todas por grupo
    Public bflip As Boolean = False
    Public bAllowChg As Boolean = True
    ''' <summary>
    ''' Shared across all elements and updated by the value setter. A new R, L or C whose value is
    ''' still -1 reports the last value set for its kind.
    ''' </summary>
    Public Shared lastRvalue As Double = 1
    Public Shared lastLvalue As Double = 1
    Public Shared lastCvalue As Double = 1
    ''' <summary>
    ''' Quality factor shown under inductor values. dblClick resets it to 200 when the entered text
    ''' has no Q part.
    ''' </summary>
    Public Q As Double = 200
	Public Ztipo As enum_Z_tipo = enum_Z_tipo.common 'puede ser masivamente 1 0 o variable. Esta variable se usara para desactivar los C_lbl_reso que correspondan
	Public iNode() As Integer = {} ' only for shorting good grounds in a transformer port
    Public Shared IDG As Integer 'default global ID
    ''' <summary>
    ''' Advanced by 8 for each copy-constructed non-text element and again for each parsed element;
    ''' the current value becomes Id_x_shortcut.
    ''' </summary>
    Public Shared IDG_S2P As Integer = 100 'ctr of Components type S2P (transformers,s3p, etc)
    Dim id1 As Long = 0
    Public bExtensionSrcLd As Boolean = False


    ''' <summary>
    ''' Lazily generates an ID the first time it is read: a random number below 1e9 is multiplied by
    ''' 1000 and IDG is added, then IDG is incremented. For example, NextDouble 0.5 with IDG 7 gives
    ''' 500000000007.
    ''' </summary>
    Property ID As Long
        Get
            Static rand As Random = New Random
            If id1 = 0 Then
                id1 = CLng(rand.NextDouble * 1000000000) * 1000 + IDG
                IDG += 1
            End If
            Return id1
        End Get
        Set(ByVal value As Long)
            ' The setter ignores a value equal to the current ID and any value of 1000 or less, so
            ' assigning 0 or a small counter cannot clear or shrink an ID.
            If value <> id1 Then
                If value > 1000 Then
                    id1 = value
                End If

            End If
        End Set
    End Property



    ''' <summary>
    ''' For tipo = s2p this selects the sub-kind (transformer, s2p, s3p, s4p) that Nuevo2 and pinta
    ''' use for layout; empty means an ordinary element.
    ''' </summary>
    Public tipo2 As enum_RLC = enum_RLC.empty 'se añade para indicar en tipo=s2p el tipo que posee 
    Public bUnconnected As Boolean = False
    ''' <summary>
    ''' Copied from Windipoles.nOrientationRLC in Nuevo2. For a link, 0 chooses the horizontal image
    ''' and anything else chooses the inverted one.
    ''' </summary>
    Public nOrientation As Integer = 0   'orientation angle (0: horiz,1: reversed, 2: rotated90, 3: roated90 reversed)
    Public oLink As C_Link = Nothing '(used for links)
    Public Id_x_shortcut As Long


    ''' <summary>
    ''' Leaves the geometry unbuilt, because Nuevo2 is not called.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Creates a new element with the next shared index. A text element stores only its location;
    ''' every other kind has its geometry built by Nuevo2 from pA and pB.
    ''' </summary>
    Public Sub New(ByVal panel1 As SplitterPanel, ByVal value As Double, ByVal tipo As enum_RLC, ByVal pA As Point, ByVal pB As Point, ByVal bBlocked As Boolean, ByVal tipo2 As enum_RLC)
        Me.panel1 = panel1
        Me.bBlocked = bBlocked
        Me.tipo2 = tipo2 'mostly considered a s2p type.. but if empty then it is counted as a regular RLC (C,R or L)
        value = value
        ' An oblique line keeps bHoriz at its default because its slope is taken from the signed
        ' point differences instead.
        If tipo <> enum_RLC.oblicuo Then bHoriz = IIf(pA.Y = pB.Y, True, False)

        ' tipo and bHoriz must be in place before Nuevo2, which branches on both.
        Me.tipo = tipo '(linea horizontal/veritical)
        index = indexG
        indexG += 1
        name = "RLC" + index.ToString
        If tipo = enum_RLC.text Then
            location1 = New Point(pA)
        Else
            Nuevo2(pA, pB)
        End If

    End Sub

    ''' <summary>
    ''' Restores an element with a given index (used for copies and by ParseRLC). Unlike the first
    ''' constructor it assigns value through the property and gives non-text elements a new
    ''' Id_x_shortcut.
    ''' </summary>
    Public Sub New(ByVal panel1 As SplitterPanel, ByVal value As Double, ByVal tipo As enum_RLC, ByVal pA As Point, ByVal pB As Point, ByVal bBlocked As Boolean, ByVal index As Integer, ByVal tipo2 As enum_RLC)
        'para copys 
        Me.panel1 = panel1
        Me.bBlocked = bBlocked
        Me.value = value
        Me.tipo2 = tipo2 'mostly considered a s2p type.. but if empty then it is counted as a regular RLC (C,R or L)

        If tipo <> enum_RLC.oblicuo Then
            bHoriz = IIf(pA.Y = pB.Y, True, False)
        End If

        Me.tipo = tipo '(linea horizontal / veritical)
        Me.index = index
        ' Keeps the shared counter ahead of every restored index, so later new elements do not
        ' reuse it. For example, restoring index 12 while indexG is 5 sets indexG to 13.
        If index >= indexG Then
            indexG = index + 1
        End If
        name = "RLC" + index.ToString
        If tipo = enum_RLC.text Then
            location1 = New Point(pA)
        Else
            IDG_S2P += 8
            Id_x_shortcut = IDG_S2P
            Nuevo2(pA, pB)
        End If
    End Sub

    ''' <summary>
    ''' Builds all local geometry for the current tipo from the absolute points pA and pB, then
    ''' calls moveTo so that ptLinea(0) lands on pA snapped to the grid. Called by both constructors
    ''' and by chType.
    ''' </summary>
    Sub Nuevo2(ByVal pA As Point, ByVal pB As Point)
        IDG += 1
        ' Reading ID generates one if none exists yet. Only a generated ID of 10000 or less is
        ' replaced by IDG, and even then the setter drops it unless IDG exceeds 1000.
        If ID > 10000 Then

        Else
            ID = IDG
        End If
        nOrientation = Windipoles.nOrientationRLC
        oLink = Nothing
        Select Case tipo
            ' A straight wire runs from the local origin along its axis, and the client rectangle
            ' pads it by 1 px on each side. For example, a horizontal wire from X=100 to X=160
            ' with grosor 1 gives ptLinea(1)=(60,0), ClientRectangle1=(-1,-1,62,3) and
            ' rctLinea=(0,0,61,1).
            Case enum_RLC.connector
                translate = New Point(0, 0)
                If bHoriz Then
                    ptLinea(0) = New Point(0, 0)
                    ptLinea(1) = New Point(Abs(pA.X - pB.X), 0)

                    ClientRectangle1 = New Rectangle(-1, -1, Abs(pA.X - pB.X) + 2, grosor + 2)
                Else ' vertical
                    ptLinea(0) = New Point(0, 0)
                    ptLinea(1) = New Point(0, Abs(pA.Y - pB.Y))
                    ClientRectangle1 = New Rectangle(-1, -1, grosor + 2, Abs(pA.Y - pB.Y) + 2)
                End If
                rctLinea = New Rectangle(ptLinea(0).X, ptLinea(0).Y, (ptLinea(1).X - ptLinea(0).X) + 1, (ptLinea(1).Y - ptLinea(0).Y) + 1)

            ' Uses signed differences, so a line drawn up or to the left gets a negative width or
            ' height. rctPinta and rctContienePt handle those signs.
            Case enum_RLC.oblicuo
                ptLinea(0) = New Point(0, 0)
                ptLinea(1) = New Point(pB.X - pA.X, pB.Y - pA.Y)
                ClientRectangle1 = New Rectangle(-1, -1, pB.X - pA.X + 2, pB.Y - pA.Y + 2)
                rctLinea = New Rectangle(ptLinea(0).X, ptLinea(0).Y, (ptLinea(1).X - ptLinea(0).X) + 1, (ptLinea(1).Y - ptLinea(0).Y) + 1)

            Case enum_RLC.empty
                'do nothing
            Case enum_RLC.link

                oLink = New C_Link(Me)
                ' ReDim without Preserve replaces the two-point arrays, so every slot is
                ' reassigned below.
                ReDim ptLinea(3) 're defined as 4

                ptLinea(0) = New Point(0, 0)
                ptLinea(1) = Point.Add(ptLinea(0), New Point(60, 0))

                ReDim ptL(3) 'redefined as 4
                ptL(0) = New Point(20, 0)
                ptL(1) = New Point(39, 0)
                ptL(2) = New Point(20, 60)
                ptL(3) = New Point(40, 60)

                ptLinea(2) = New Point(0, 60)
                ptLinea(3) = Point.Add(ptLinea(2), New Point(60, 0))

                If nOrientation = 0 Then
                    imgComp = My.Resources.Resource1.link
                    imgCompRed = My.Resources.Resource1.linkRed
                    bHoriz = True
                Else
                    imgComp = My.Resources.Resource1.linkInv
                    imgCompRed = My.Resources.Resource1.linkInvRed
                    bHoriz = False
                End If

                rctComp = New Rectangle(New Point(13, 0), New Size(60, 60))


                imgML = My.Resources.Resource1.moreLessV
                Dim rct As New Rectangle(0, 0, 0, 0)
                ' Two control rectangles are kept: rctML to the right of the image and rctML2 at
                ' the left. mouseDown and dblClick use rctML when horizontal and rctML2 otherwise.
                rctML = New Rectangle(rctComp.Left + 30 + 5, 8, imgML.Width, imgML.Height)
                rctML2 = New Rectangle(0, 8, imgML.Width, imgML.Height)
                imgML2 = My.Resources.Resource1.moreLessV
                ' Magnitude of the coupling step. mouseDown gives it the sign of the click.
                incrDb = 0.01

            ' Multi-port blocks get a fixed layout chosen by tipo2. Their endpoints do not depend
            ' on the distance between pA and pB.
            Case enum_RLC.s2p
                'ponerle el 0 y el 4 solo si son de dos puertos, lo mismo si es TRANSFORMER...
                Select Case tipo2
                    Case enum_RLC.transformer, enum_RLC.s2p
                        ' Two-port and transformer blocks use the same four-lead layout as a link
                        ' and differ only in their images.
                        ReDim ptLinea(3) 're defined as 4

                        ptLinea(0) = New Point(0, 0)
                        ptLinea(1) = Point.Add(ptLinea(0), New Point(60, 0))

                        ReDim ptL(3) 'redefined as 4
                        ptL(0) = New Point(20, 0)
                        ptL(1) = New Point(39, 0)
                        ptL(2) = New Point(20, 60)
                        ptL(3) = New Point(40, 60)

                        ptLinea(2) = New Point(0, 60)
                        ptLinea(3) = Point.Add(ptLinea(2), New Point(60, 0))
                        If tipo2 = enum_RLC.transformer Then
                            imgComp = My.Resources.Resource1.transformer
                            imgCompRed = My.Resources.Resource1.transformerRed
                        Else
                            imgComp = My.Resources.Resource1.s2p1
                            imgCompRed = My.Resources.Resource1.s2pRed
                        End If

                        rctComp = New Rectangle(New Point(13, 0), New Size(60, 60))
                        imgML = My.Resources.Resource1.moreLessV
                        Dim rct As New Rectangle(0, 0, 0, 0)
                        rctML = rct
                        imgML2 = My.Resources.Resource1.moreLessV
                        rctML2 = rct
                        bHoriz = False

                    Case enum_RLC.s3p
                        ' Three-port blocks have six lead endpoints (three lines) and eight ptL
                        ' points.
                        ReDim ptLinea(5)
                        ptLinea(0) = New Point(10, 10)
                        ptLinea(1) = Point.Add(ptLinea(0), New Point(95, 0))

                        ReDim ptL(7)
                        ptL(0) = New Point(20, 0)
                        ptL(1) = New Point(39, 0)
                        ptL(2) = New Point(20, 60)
                        ptL(3) = New Point(40, 60)
                        ptL(4) = New Point(0, 20)
                        ptL(5) = New Point(0, 80)
                        ptL(6) = New Point(60, 20)
                        ptL(7) = New Point(60, 80)

                        ptLinea(2) = New Point(10, 70)
                        ptLinea(3) = Point.Add(ptLinea(2), New Point(95, 0))
                        ptLinea(4) = New Point(35, 80)
                        ptLinea(5) = Point.Add(ptLinea(4), New Point(60, 0))

                        imgComp = My.Resources.Resource1.s3p
                        imgCompRed = My.Resources.Resource1.s3pRed
                        rctComp = New Rectangle(New Point(13, 0), New Size(60, 60))
                        imgML = My.Resources.Resource1.moreLessV
                        Dim rct As New Rectangle(0, 0, 0, 0)
                        rctML = rct
                        imgML2 = My.Resources.Resource1.moreLessV
                        rctML2 = rct
                        bHoriz = False
                    Case enum_RLC.s4p
                        ' Four-port blocks add two vertical 80 px leads at X=35 and X=95 to the
                        ' two horizontal ones.
                        ReDim ptLinea(7)
                        ptLinea(0) = New Point(10, 10)
                        ptLinea(1) = Point.Add(ptLinea(0), New Point(95, 0))

                        ReDim ptL(7)
                        ptL(0) = New Point(20, 0)
                        ptL(1) = New Point(39, 0)
                        ptL(2) = New Point(20, 60)
                        ptL(3) = New Point(40, 60)
                        ptL(4) = New Point(0, 20)
                        ptL(5) = New Point(0, 80)
                        ptL(6) = New Point(60, 20)
                        ptL(7) = New Point(60, 80)

                        ptLinea(2) = New Point(10, 70)
                        ptLinea(3) = Point.Add(ptLinea(2), New Point(95, 0))
                        ptLinea(4) = New Point(35, 0)
                        ptLinea(5) = Point.Add(ptLinea(4), New Point(0, 80))

                        ptLinea(6) = New Point(95, 0)
                        ptLinea(7) = Point.Add(ptLinea(6), New Point(0, 80))

                        imgComp = My.Resources.Resource1.s4p
                        imgCompRed = My.Resources.Resource1.s4pRed
                        rctComp = New Rectangle(New Point(13, 0), New Size(60, 60))
                        imgML = My.Resources.Resource1.moreLessV
                        Dim rct As New Rectangle(0, 0, 0, 0)
                        rctML = rct
                        imgML2 = My.Resources.Resource1.moreLessV
                        rctML2 = rct
                        bHoriz = False
                End Select

                ' After the sub-kind branch, rctML becomes the control image's own rectangle inset
                ' by 6 px on every side, so an image of width W and height H yields a W-12 by H-12
                ' area at (6,6).
                rctML = New Rectangle(6, 6, imgML.Width - 12, imgML.Height - 12)

            Case enum_RLC.s4p

            ' Ground has a 10 px lead and source a 1 px lead, with the symbol placed at the lead's
            ' far end.
            Case enum_RLC.ground, enum_RLC.source
                If bHoriz Then
                    ptLinea(0) = New Point(0, 0)
                    ptLinea(1) = Point.Add(ptLinea(0), New Point(10, 0))
                    If tipo = enum_RLC.ground Then
                        imgComp = My.Resources.Resource1.groundH
                        imgCompRed = My.Resources.Resource1.groundRedH
                    Else
                        ptLinea(1) = Point.Add(ptLinea(0), New Point(1, 0))
                        imgComp = My.Resources.Resource1.source
                        imgCompRed = My.Resources.Resource1.groundRedH
                    End If
                    ' The divide by 2 produces a Double that is rounded to an Integer with
                    ' banker's rounding. For example, an image height of 21 gives Y = 0 - 10.5 + 1
                    ' = -9.5, which becomes -10.
                    rctComp = New Rectangle(ptLinea(1).X, ptLinea(1).Y - imgComp.Height / 2 + 1, imgComp.Width, imgComp.Height)
                    clientRectangle = New Rectangle(0, 0, imgComp.Width, imgComp.Height)
                ElseIf Windipoles.nOrientationRLC = 0 Then
                    ptLinea(0) = New Point(0, 0)
                    ptLinea(1) = Point.Add(ptLinea(0), New Point(0, 10))
                    If tipo = enum_RLC.ground Then
                        imgComp = My.Resources.Resource1.ground
                        imgCompRed = My.Resources.Resource1.groundRed
                        rctComp = New Rectangle(ptLinea(1).X - imgComp.Width / 2, ptLinea(1).Y, imgComp.Width, imgComp.Height)
                    Else
                        ptLinea(1) = Point.Add(ptLinea(0), New Point(0, 1))
                        imgComp = My.Resources.Resource1.sourceV
                        imgCompRed = My.Resources.Resource1.sourceVred
                        rctComp = New Rectangle(ptLinea(1).X - imgComp.Width / 2 + 1, ptLinea(1).Y, imgComp.Width, imgComp.Height)
                    End If
                    clientRectangle = New Rectangle(0, 0, imgComp.Width, imgComp.Height)
                Else
                    ' Inverted vertical layout: the lead starts 17 px below its previous start
                    ' point, which is (0,0) for a fresh element, and ends at the origin where the
                    ' image begins.
                    ptLinea(0) = Point.Add(ptLinea(0), New Point(0, 17))
                    ptLinea(1) = New Point(0, 0)
                    If tipo = enum_RLC.ground Then
                        imgComp = My.Resources.Resource1.groundInv
                        imgCompRed = My.Resources.Resource1.groundInvRed
                        rctComp = New Rectangle(ptLinea(1).X - imgComp.Width / 2, ptLinea(1).Y, imgComp.Width, imgComp.Height)
                    Else
                        ptLinea(1) = Point.Add(ptLinea(0), New Point(0, 1))
                        imgComp = My.Resources.Resource1.sourceV
                        imgCompRed = My.Resources.Resource1.sourceVred
                        rctComp = New Rectangle(ptLinea(1).X - imgComp.Width / 2 + 1, ptLinea(1).Y, imgComp.Width, imgComp.Height)
                    End If
                    clientRectangle = New Rectangle(0, 0, imgComp.Width, imgComp.Height)
                End If

            ' R, L, C and any other kind land here. A vertical element adds 3 to tipo-1, so the
            ' horizontal and vertical image of each kind have separate cases.
            Case Else
                Dim n As Integer = CInt(IIf(bHoriz, 0, 3)) + tipo - 1
                imgComp = Nothing
                Select Case n
                    Case enum_RLC.R - 1 'enumRLC.R
                        imgComp = My.Resources.Resource1.resistor
                    Case enum_RLC.L - 1 'enumRLC.L
                        imgComp = My.Resources.Resource1.inductor
                    Case enum_RLC.C - 1 'enumRLC.C
                        imgComp = My.Resources.Resource1.capacitor
                    Case enum_RLC.R - 1 + 3 'enumRLC.R
                        imgComp = My.Resources.Resource1.resistorV
                    Case enum_RLC.L - 1 + 3 'enumRLC.L
                        imgComp = My.Resources.Resource1.inductorV
                    Case enum_RLC.C - 1 + 3 'enumRLC.C
                        imgComp = My.Resources.Resource1.capacitorV
                End Select

                ' Horizontal layout: the lead spans the full distance between the points, the
                ' image sits 6 px above the lead (3 px more for L), and the control sits under the
                ' image.
                If bHoriz Then
                    translate = New Point(0, 0)
                    ptLinea(0) = New Point(0, 0)
                    ptLinea(1) = New Point(Abs(pA.X - pB.X), 0)

                    rctLinea = New Rectangle(ptLinea(0).X, ptLinea(0).Y, (ptLinea(1).X - ptLinea(0).X) + 1, (ptLinea(1).Y - ptLinea(0).Y) + 1)
                    rctComp = New Rectangle(ptLinea(0).X, ptLinea(0).Y - 6, imgComp.Width, imgComp.Height)
                    If tipo = enum_RLC.L Then rctComp.Y -= 3
                    imgML = My.Resources.Resource1.moreLess
                    rctML = New Rectangle(0, rctComp.Bottom - 0, imgML.Width, imgML.Height)
                Else ' vertical
                    ' Vertical layout mirrors the horizontal one: the image sits 6 px left of the
                    ' lead and the control 3 px right of the image.
                    translate = New Point(0, 0)
                    ptLinea(0) = New Point(0, 0)
                    ptLinea(1) = New Point(0, Abs(pA.Y - pB.Y))
                    rctLinea = New Rectangle(ptLinea(0).X, ptLinea(0).Y, (ptLinea(1).X - ptLinea(0).X) + 1, (ptLinea(1).Y - ptLinea(0).Y) + 1)

                    rctComp = New Rectangle(ptLinea(0).X - 6, ptLinea(0).Y, imgComp.Width, imgComp.Height)
                    imgML = My.Resources.Resource1.moreLessV
                    rctML = New Rectangle(rctComp.Right + 3, 0, imgML.Width, imgML.Height)
                End If
                ' Centres the image and the control along the lead by shifting them half of the
                ' spare length. For example, a 100 px lead with a 40 px image shifts them by 30; a
                ' spare of 61 shifts by 30.5, which banker's rounding turns into 30 when X starts
                ' at 0.
                If bHoriz Then
                    If tipo = enum_RLC.C OrElse tipo = enum_RLC.R Then
                        rctComp.X += CType(pB.X - pA.X - imgComp.Width, Double) / 2
                        rctML.X += CType(pB.X - pA.X - imgML.Width, Double) / 2
                    ElseIf tipo = enum_RLC.L Then
                        rctComp.X += CType(pB.X - pA.X - imgComp.Width, Double) / 2
                        rctML.X += CType(pB.X - pA.X - imgML.Width, Double) / 2
                    End If

                    ' ptL(0) and ptL(1) bracket the image, so pinta draws the lead in two pieces
                    ' that stop at the image edges.
                    ptL(0) = New Point(rctComp.X, ptLinea(0).Y)
                    ptL(1) = New Point(rctComp.Right, ptL(0).Y)
                    ' After sorting, the first and last entries are the minimum and maximum, which
                    ' become the bounds. The extra 40 px right of the control and 23 px below it
                    ' leave room for the value text.
                    Dim vX As Integer() = {ptLinea(0).X - 3, rctComp.Left, rctML.Right + 40}
                    Dim vY As Integer() = {ptLinea(0).Y - 3, rctComp.Y, rctML.Bottom + 23, ptLinea(1).Y + 3}
                    Array.Sort(vX)
                    Array.Sort(vY)
                    ClientRectangle1 = New Rectangle(vX(0), vY(0), (vX(vX.Length - 1) - vX(0)), vY(vY.Length - 1) - vY(0))

                Else    'vertical
                    If tipo = enum_RLC.C OrElse tipo = enum_RLC.R Then
                        rctComp.Y += CType(pB.Y - pA.Y - imgComp.Height, Double) / 2
                        If tipo = enum_RLC.R Then
                            rctComp.X += 1
                        End If
                        rctML.Y += CType(pB.Y - pA.Y - imgML.Height, Double) / 2
                    ElseIf tipo = enum_RLC.L Then
                        rctComp.X += 5
                        rctML.X += 6
                        rctComp.Y += CType(pB.Y - pA.Y - imgComp.Height, Double) / 2
                        rctML.Y += CType(pB.Y - pA.Y - imgML.Height, Double) / 2

                    End If

                    ' Vertical version of the gap points and bounds: the gap runs from the image
                    ' top to the image bottom.
                    ptL(0) = New Point(ptLinea(0).X, rctComp.Y)
                    ptL(1) = New Point(ptL(0).X, rctComp.Bottom)
                    Dim vX As Integer() = {ptLinea(0).X - 3, rctComp.Left, rctML.Right + 40}
                    Dim vY As Integer() = {ptLinea(0).Y - 3, rctComp.Y, rctML.Y, ptLinea(1).Y + 3}
                    Array.Sort(vX)
                    Array.Sort(vY)
                    ClientRectangle1 = New Rectangle(vX(0), vY(0), (vX(vX.Length - 1) - vX(0)), vY(vY.Length - 1) - vY(0))
                End If

        End Select
        ' Clears the location so moveTo sets it only from pA and ptLinea(0). moveTo snaps to the
        ' grid again by default.
        location1 = New Point(0, 0)
        If tipo <> enum_RLC.text Then pA = C_Pt.ptNearest2Grid(pA)
        moveTo(pA, False)
     End Sub
    Property group() As enum_groupRLC
        Get
            Return group1
        End Get
        Set(ByVal Value As enum_groupRLC)
            group1 = Value
        End Set
    End Property
    Property bBlocked() As Boolean
        Get
            Return bBlocked1
        End Get
        Set(ByVal Value As Boolean)
            bBlocked1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Selecting or deselecting any member of the load or source group applies the same state to
    ''' every element of that group in the current circuit. The per-instance static bEn blocks
    ''' re-entry while this runs.
    ''' </summary>
    Property bSelected() As Boolean
        Get
            Return bSelected1
        End Get
        Set(ByVal selected As Boolean)
            Static bEn As Boolean = False
            If bEn = True Then Exit Property
            bEn = True
            If selected = bSelected1 Then
                bEn = False
                Exit Property
            End If
            Dim bLoad As Boolean
            Dim bSource As Boolean
            If group1 = enum_groupRLC.load Then
                bLoad = True
            ElseIf group1 = enum_groupRLC.source Then
                bSource = True
            End If
            ' Writes the backing field of each group member directly, so no cascade recurses; this
            ' element changes only if it is in the current circuit's array.
            If bLoad OrElse bSource Then
                For i As Integer = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                    Dim rlc As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(i)
                    If bLoad AndAlso rlc.group = enum_groupRLC.load Then
                        rlc.bSelected1 = selected
                    ElseIf bSource AndAlso rlc.group = enum_groupRLC.source Then
                        rlc.bSelected1 = selected
                    End If
                    rlc = Nothing
                Next
            Else
                ' Elements outside the load and source groups change only themselves.
                If selected = False Then
                    bSelected1 = selected
                Else
                    bSelected1 = selected
                End If
            End If
            bEn = False
        End Set
    End Property

    ''' <summary>
    ''' Local bounds relative to location. For an oblique line this can have negative width or
    ''' height.
    ''' </summary>
    Property clientRectangle() As Rectangle
        Get
            Return ClientRectangle1
        End Get
        Set(ByVal Value As Rectangle)
            ClientRectangle1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; only Nuevo2, moveTo and incrPos change the position.
    ''' </summary>
    ReadOnly Property location() As Point
        Get
            Return location1

        End Get
    End Property

    Property grosor() As Integer
        Get
            Return grosor1
        End Get
        Set(ByVal Value As Integer)
            grosor1 = Value
        End Set
    End Property

    Property tipo() As enum_RLC
        Get
            Return tipo1
        End Get

        Set(value As enum_RLC)
            tipo1 = value
        End Set
    End Property

    ''' <summary>
    ''' Serializes the element as CRLF-joined fields, prefixed by ID and ";;". Field positions: 1
    ''' value, 2 kind, 3 blocked, 4 index, 5 text, 6 location, 7-8 first two lead endpoints, 9 flip,
    ''' 10 allow-change, 11 group, 12 Q, 13 Ztipo, 14 file path, 15-16 N1/N2, 17 sub-kind, 18
    ''' orientation, 19 label ID, 20 link, 21 extension flag. ParseRLC relies on these exact
    ''' positions.
    ''' </summary>
    Function aStrRLC() As String
        If tipo = enum_RLC.connector OrElse tipo = enum_RLC.ground OrElse tipo = enum_RLC.oblicuo OrElse tipo = enum_RLC.source OrElse tipo = enum_RLC.text Then value1 = 0
        ' Ztipo is reset to common on every save, so the written value is always the common code.
        Ztipo = enum_Z_tipo.common
        Dim sFilePath As String = ""
        Dim sN1 As String = ""
        Dim sN2 As String = ""
        Dim tipo3 As enum_RLC = Me.tipo
        Dim sID As String = "" 'to use as the "true" id
        Dim sLink As String = ""
        If tipo = enum_RLC.link Then
            sLink = oLink.ToString
        End If
        ' Requires every element whose tipo is s2p to be a C_S2P instance; otherwise CType throws
        ' InvalidCastException.
        If tipo = enum_RLC.s2p Then
            Dim rlc As C_S2P = CType(Me, C_S2P)
            sFilePath = rlc.filePath
            If rlc.tipo2 = enum_RLC.transformer Then
                sN1 = rlc.N1.ToString
                sN2 = rlc.N2.ToString
            End If
            ' Saves the sub-kind in field 17 and the block's lbl_ID as its identifier.
            tipo3 = rlc.tipo2
            sID = rlc.lbl_ID.ToString

        Else
            sID = ID.ToString
        End If
        ' value1 is written directly rather than through the value property, so an element whose
        ' value was never set is saved as -1. Numbers use the invariant en-US format, so saved
        ' files do not depend on the machine's locale.
        Dim s() As String = {"Component (" + Me.tipo.ToString + "):", value1.ToString(us), CInt(tipo1).ToString, bBlocked.ToString, index.ToString, text, _
                       C_Pt.aStrPt(location1), C_Pt.aStrPt(ptLinea(0)), C_Pt.aStrPt(ptLinea(1)), bflip.ToString, _
                        bAllowChg.ToString, CInt(group).ToString, Q.ToString(us), CInt(Ztipo).ToString, sFilePath, sN1, sN2, CInt(tipo3).ToString, nOrientation.ToString, sID, sLink, bExtensionSrcLd.ToString}
        Dim sRet As String = Join(s, vbCrLf)
        Return ID.ToString() + ";;" + sRet
    End Function
    ''' <summary>
    ''' en-US without user overrides, which gives a dot decimal separator for writing and parsing
    ''' values and Q.
    ''' </summary>
    Shared us As New System.Globalization.CultureInfo("en-US", False)

    ''' <summary>
    ''' Rebuilds an element from aStrRLC text. It accepts input with or without the numeric "ID;;"
    ''' prefix; for example, "123;;Component..." takes the field list from the part after ";;",
    ''' while text without ";;" is used whole.
    ''' </summary>
    Shared Function ParseRLC(ByVal e2a As String) As C_RLC
        Dim v() As String
        v = Split(e2a, ";;")
        Dim e2 As String = ""
        If v.Length = 1 OrElse Not IsNumeric(v(0)) Then
            e2 = v(0)
        Else
            e2 = v(1)
        End If
        Dim s() As String = Split(e2, vbCrLf)
        ' Field 0 is the header and is skipped. Fields 1-13 are parsed unconditionally, so Parse
        ' throws if any is missing or malformed; fields 14 and later are optional and guarded by
        ' length.
        Dim value As Double = Double.Parse(s(1), us)
        Dim tipo As enum_RLC = CType(Integer.Parse(s(2)), enum_RLC)
        Dim bBlocked As Boolean = Boolean.Parse(s(3))
        Dim index As Integer = Integer.Parse(s(4))
        Dim text As String = s(5)

        Dim location As Point = C_Pt.parsePt(s(6))
        Dim a() As Point = {C_Pt.parsePt(s(7)), C_Pt.parsePt(s(8))}
        Dim bflip As Boolean = Boolean.Parse(s(9))
        Dim bAllowChg As Boolean = Boolean.Parse(s(10))
        Dim group As enum_groupRLC = CType(Integer.Parse(s(11)), enum_groupRLC)
        Dim Q As Double = Double.Parse(s(12), us)
        Dim Ztipo As enum_Z_tipo = CType(Integer.Parse(s(13), us), enum_Z_tipo)
        Dim tipo2 As Object = Nothing

        Dim tipo4 As enum_RLC = enum_RLC.empty
        Dim nOrientation As Integer = 0
        Dim lbl_ID As Long = 0
        Dim oLink As C_Link = Nothing
        Dim bExtension As Boolean = False
        ' The orientation is pushed into the shared Windipoles.nOrientationRLC before construction
        ' so Nuevo2 uses it. It is reset to 0 further down.
        If s.Length >= 19 Then
            Integer.TryParse(s(18), nOrientation)
            Windipoles.nOrientationRLC = nOrientation
            If s.Length >= 20 Then
                Long.TryParse(s(19), lbl_ID)
                If s.Length >= 21 Then
                    If s.Length >= 22 Then Boolean.TryParse(s(21), bExtension)

                End If
            End If
        End If

        ' For a block, the sub-kind from field 17 is read before construction because Nuevo2 lays
        ' out the block according to tipo2.
        If tipo = enum_RLC.s2p Then
            If s.Length > 17 Then
                tipo4 = CType(Integer.Parse(s(17)), enum_RLC)
            End If

            ' The lead endpoints are turned back into absolute points by adding location. No panel
            ' is attached here.
            tipo2 = New C_S2P(Nothing, value, tipo, Point.Add(location, a(0)), Point.Add(location, a(1)), bBlocked, index, tipo4)

            Dim rlc As C_S2P = tipo2
            If s.Length > 14 Then

                rlc.filePath = s(14)
                ' A non-empty path keeps only the part after the last backslash as the display
                ' name; for example, "dir\sub\f.s2p" gives "f.s2p".
                If Len(s(14)) Then
                    Dim sFile() As String = Split(s(14), "\")
                    rlc.nomFile = sFile(sFile.Length - 1)
                End If
                If s.Length > 16 Then

                    ' TryParse leaves N1 and N2 at 0 when a field does not parse.
                    Double.TryParse(s(15), rlc.N1)
                    Double.TryParse(s(16), rlc.N2)
                    If s.Length > 17 Then
                        Try
                            ' A malformed sub-kind is ignored and the value set by the constructor
                            ' is kept.
                            rlc.tipo2 = CType(Integer.Parse(s(17)), enum_RLC)
                        Catch ex As Exception

                        End Try

                        ' Transformers need their parameters derived from N1/N2 right after
                        ' loading.
                        If CType(tipo2, C_S2P).tipo2 = enum_RLC.transformer Then
                            rlc.get_Transf_S_and_Yparams()
                        End If
                        rlc.lbl_ID = lbl_ID
                    End If
                End If
            End If

        Else
            tipo2 = New C_RLC(Nothing, value, tipo, Point.Add(location, a(0)), Point.Add(location, a(1)), bBlocked, index, enum_RLC.empty)
            ' tipo2 is declared as Object, so .id is bound late under Option Strict Off and
            ' resolves to ID. The ID setter drops label IDs of 1000 or less.
            tipo2.id = lbl_ID 'necesita el id para saber cuando añadir un link (rlc adicional)
            If s.Length >= 21 Then
                If Not s(20).Length = 0 Then
                    ' The link text in field 20 is parsed against the new element, and the result
                    ' is attached further down.
                    oLink = C_Link.parse(s(20), tipo2)
                End If
            End If
        End If

        ' ID precedence: a label ID above 1000 wins; otherwise text without a numeric prefix gets
        ' the next IDG, and text with one takes that prefix. For example, "57;;..." with label ID
        ' 0 gets ID 57, which the setter then drops because it is not above 1000.
        If lbl_ID > 1000 Then
            tipo2.id = lbl_ID
        Else
            If v.Length = 1 OrElse Not IsNumeric(v(0)) Then
                IDG += 1
                tipo2.id = IDG
            Else
                tipo2.id = Long.Parse(v(0))
            End If
        End If

        tipo2.text = text
        tipo2.bflip = bflip
        tipo2.bAllowChg = bAllowChg
        tipo2.group = group
        tipo2.Q = Q
        tipo2.oLink = oLink
        ' Restores the shared orientation so later Nuevo2 calls are not affected by this element.
        Windipoles.nOrientationRLC = 0

        ' finally, update ID_x_shortcut
        IDG_S2P += 8
        ' For a non-text element built through the copy constructor, IDG_S2P has already moved by
        ' 8, so it moves 16 in total and the element keeps the later value.
        tipo2.Id_x_shortcut = IDG_S2P


        ' Blocks return here and also load their frequency data. They return before the extension
        ' flag is assigned, so bExtensionSrcLd stays False for them.
        If tipo = enum_RLC.s2p Then

            Dim rlc As C_S2P = tipo2
            rlc.getFreq()
            Return rlc
        End If
        tipo2.bextensionsrcld = bExtension
        Return tipo2
    End Function


    Property isHoriz() As Boolean
        Get
            Return bHoriz
        End Get
        Set(val As Boolean)
            bHoriz = val
        End Set
    End Property


    ''' <summary>
    ''' Builds the display text from value in base units: ohms for R, nH for L and blocks, pF for C,
    ''' and a coupling factor k for links. For example, R 4700 gives "4.7 KΩ", L 2500 gives "2.5 uH"
    ''' plus a line with "200Q", and C 150000 gives "150" and "nF" on two lines.
    ''' </summary>
    Function aStrValue() As String
        Dim s As String = ""
        Try
            If tipo = enum_RLC.R Then
                If value < 1000.0 Then
                    s += String.Format(us, "{0} Ω", value)
                Else
                    s += String.Format(us, "{0} KΩ", Round(value / 1000, 2))
                End If
            ElseIf tipo = enum_RLC.L OrElse tipo = enum_RLC.s2p Then
                ' Values under 0.1 nH are printed unrounded and then cut to two decimals by the
                ' regex below; for example, 0.012345 becomes "0.01 nH".
                If value < 0.1 Then
                    s += String.Format(us, "{0} nH", value)
                ElseIf value < 1000 Then
                    s += String.Format(us, "{0} nH", Round(value, 2))
                ElseIf value < 1000000 Then
                    s += String.Format(us, "{0} uH", Round(value / 1000, 2))
                ElseIf value < 1000000000 Then
                    s += String.Format(us, "{0} mH", Round(value / 1000000, 2))
                Else
                    s += String.Format(us, "{0} H", Round(value / 1000000000, 2))
                End If
                ' Q is shown rounded on a second line, for example "200Q".
                s += vbCrLf + Round(Q).ToString(us) + "Q"
            ElseIf tipo = enum_RLC.C Then
                If value < 0.01 Then
                    ' Very small capacitances use two-digit scientific notation. The regex below
                    ' needs three or more decimals, so it leaves this form untouched.
                    s = s + value.ToString("e2", us) + "pF"
                ElseIf value < 1000 Then
                    s += String.Format(us, "{0}" + vbCrLf + "pF", value)
                ElseIf value < 1000000 Then
                    s += String.Format(us, "{0}" + vbCrLf + "nF", Round(value / 1000, 2))
                ElseIf value < 1000000000 Then
                    s += String.Format(us, "{0}" + vbCrLf + "uF", Round(value / 1000000, 2))
                ElseIf value < 1e+12 Then
                    s += String.Format(us, "{0}" + vbCrLf + "mF", Round(value / 1e+9, 2))
                Else
                    s += String.Format(us, "{0}" + vbCrLf + "F", Round(value / 1e+12, 2))
                End If
            ElseIf tipo = enum_RLC.link Then
                ' The format shows up to three decimals and the regex then cuts to two; for
                ' example, 0.12345 becomes "k=0.123" and then "k=0.12".
                s = String.Format(us, "k={0:0.0##}", value)
            End If
            ' Keeps exactly two digits after a decimal point when more follow, without rounding;
            ' numbers with two or fewer decimals are unchanged.
            s = Regex.Replace(s, "(?<deci>\.[0-9]{2})[0-9]+", "${deci}")

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
        Return s
    End Function
    ''' <summary>
    ''' Draws the element using local coordinates (ptLinea, ptL, rctComp, rctML), so the caller's
    ''' Graphics must already be offset to the element. The return value is location plus loc2 plus
    ''' scroll when the symbol is drawn, and an empty Point when bDrawOnlyValue is set.
    ''' </summary>
    Public Overridable Function pinta(ByRef e As PaintEventArgs, ByVal loc2 As Point, ByVal hscroll As Integer, ByVal vscroll As Integer, ByVal bPrint As Boolean, ByVal bDrawOnlyValue As Boolean) As Point

        Dim pt As Point
        Dim rctPan As Rectangle = panel1.ClientRectangle
        Dim gr As Graphics = e.Graphics
        Dim brush As Brush
        Dim pen As Pen
        If Not bDrawOnlyValue Then
            pt = New Point(location.X + loc2.X + hscroll, location.Y + loc2.Y + vscroll)

            brush = brBlack
            pen = blackPen

            ' Load and source group members are drawn green. Selection overrides this with red
            ' just below.
            If group = enum_groupRLC.load OrElse group = enum_groupRLC.source Then
                pen = greenPen
            Else
                pen = blackPen
            End If
            gr.CompositingQuality = CompositingQuality.HighQuality
            gr.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            gr.TextContrast = 5
            If bSelected Then
                brush = brRed
                pen = redPen
            End If
            ' Text and oblique lines jump to the end, so they get no value label and rctValue is
            ' not refreshed.
            If tipo = enum_RLC.text Then
                e.Graphics.DrawString(text, fnt, brush, 0, 0)
                GoTo salta
            End If

            If tipo = enum_RLC.oblicuo Then
                e.Graphics.DrawLine(pen, ptLinea(0), ptLinea(1))
                GoTo salta
            End If

            ' Wires, grounds and sources have a single lead; R, L and C are drawn as two leads
            ' that stop at the image edges (ptL).
            If tipo = enum_RLC.connector OrElse tipo = enum_RLC.ground OrElse tipo = enum_RLC.source Then
                gr.DrawLine(pen, ptLinea(0), ptLinea(1))
            ElseIf tipo <> enum_RLC.s2p And tipo <> enum_RLC.link Then
                gr.DrawLine(pen, ptLinea(0), ptL(0))
                gr.DrawLine(pen, ptL(1), ptLinea(1))
            End If

            ' Flipped ground and source images are mirrored along X when horizontal and along Y
            ' when vertical. The function then exits with an empty Point and draws no value text.
            If tipo = enum_RLC.ground OrElse tipo = enum_RLC.source Then

                If bSelected Then
                    If bflip Then
                        If bHoriz Then
                            flipImage(gr, CType(imgCompRed, Bitmap), rctComp.X, rctComp.Y, True, False)
                        Else
                            flipImage(gr, CType(imgCompRed, Bitmap), rctComp.X, rctComp.Y, False, True)
                        End If
                    Else
                        e.Graphics.DrawImage(imgCompRed, rctComp)
                    End If
                Else
                    If bflip Then
                        If bHoriz Then
                            flipImage(gr, CType(imgComp, Bitmap), rctComp.X, rctComp.Y, True, False)
                        Else
                            flipImage(gr, CType(imgComp, Bitmap), rctComp.X, rctComp.Y, False, True)
                        End If
                    Else
                        e.Graphics.DrawImage(imgComp, rctComp)
                    End If
                End If
                Exit Function
            End If

            Dim gp As New GraphicsPath()
            If tipo = enum_RLC.connector Then
                'nada
            ElseIf bHoriz Then

                ' When printing, C and L images are nudged up half a pixel and their control 3 px
                ' left.
                If bPrint AndAlso (tipo = enum_RLC.C OrElse tipo = enum_RLC.L) Then
                    gr.DrawImage(imgComp, rctComp.X, rctComp.Y - 0.5F)
                ElseIf tipo <> enum_RLC.s2p And tipo <> enum_RLC.link Then
                    gr.DrawImage(imgComp, rctComp.X, rctComp.Y)
                End If


                If tipo <> enum_RLC.s2p Then
                    If bPrint AndAlso (tipo = enum_RLC.C OrElse tipo = enum_RLC.L) Then
                        gr.DrawImage(imgML, rctML.X - 3, rctML.Y)
                    Else
                        gr.DrawImage(imgML, rctML.X, rctML.Y)
                    End If
                End If
                If tipo = enum_RLC.link Then
                    If bSelected Then
                        gr.DrawImage(imgCompRed, rctComp.X, rctComp.Y)
                    Else
                        gr.DrawImage(imgComp, rctComp.X, rctComp.Y)
                    End If

                End If
            Else
                ' In the vertical branch only blocks and links have a red image to draw when
                ' selected.
                If bSelected AndAlso (tipo = enum_RLC.s2p OrElse tipo = enum_RLC.link) Then
                    gr.DrawImage(imgCompRed, rctComp.X, rctComp.Y)
                    If tipo <> enum_RLC.s2p And tipo <> enum_RLC.link Then
                        gr.DrawImage(imgML, rctML.X, rctML.Y)
                    End If
                Else
                    gr.DrawImage(imgComp, rctComp.X, rctComp.Y)
                    If tipo <> enum_RLC.s2p And tipo <> enum_RLC.link Then
                        gr.DrawImage(imgML, rctML.X, rctML.Y)
                    End If

                End If
                If tipo = enum_RLC.link Then
                    gr.DrawImage(imgML, rctML2.X, rctML2.Y)
                End If
            End If


            If tipo = enum_RLC.link Then
                e.Graphics.DrawLine(pen, ptLinea(0), ptL(0))
                e.Graphics.DrawLine(pen, ptL(1), ptLinea(1))
            End If
            ' And binds tighter than Or, so this covers two-port and transformer blocks plus
            ' links. Three- and four-port blocks get no lead lines here.
            If tipo = enum_RLC.s2p AndAlso tipo2 <> enum_RLC.s4p AndAlso tipo2 <> enum_RLC.s3p Or tipo = enum_RLC.link Then
                e.Graphics.DrawLine(pen, ptLinea(0), ptL(0))
                e.Graphics.DrawLine(pen, ptL(1), ptLinea(1))
                e.Graphics.DrawLine(pen, ptLinea(2), ptL(2))
                e.Graphics.DrawLine(pen, ptL(3), ptLinea(3))

            End If
        End If
        ' Draws the value text for everything except wires. Horizontal elements centre it under
        ' the control and vertical ones put it to the right; it is drawn only when its rectangle
        ' meets the panel's client area.
        If (tipo <> enum_RLC.connector) Then
            Dim sz As SizeF = e.Graphics.MeasureString(aStrValue(), fnt)
            Dim rctt = New Rectangle(3, 0, sz.Width, sz.Height)
            brush = brBlack
            If bSelected Then brush = brRed
            Dim ptValue As Point
            ' Link text goes at a fixed offset near the top-left, half a control height above the
            ' local origin.
            If tipo = enum_RLC.link Then
                e.Graphics.DrawString(aStrValue(), fnt, brush, 2, (-imgML.Height) / 2 + 2)
            Else
                If bHoriz Then
                    ptValue = New Point((rctML.Right + rctML.Left - sz.Width) / 2, rctML.Bottom + 3)
                    Dim rct As New Rectangle(ptValue.X, ptValue.Y, sz.Width, sz.Height)
                    If rctPan.IntersectsWith(AddLoc(rct)) Then e.Graphics.DrawString(aStrValue(), fnt, brush, ptValue.X, ptValue.Y)
                Else
                    If tipo <> enum_RLC.s2p Then
                        Dim ssrugg As String = aStrValue()

                        Dim fuente As System.Drawing.Font = fnt
                        ptValue = New Point(rctML.Right + 3, (rctML.Top + rctML.Bottom - sz.Height) / 2)
                        Dim rct As New Rectangle(ptValue.X, ptValue.Y, sz.Width, sz.Height)
                        Dim rct0 = AddLoc(rct)
                        ' The vertical case subtracts the scroll offsets of the main panel before
                        ' testing visibility.
                        rct0.X -= Windipoles.panel1.HorizontalScroll.Value
                        rct0.Y -= Windipoles.panel1.VerticalScroll.Value
                        If rctPan.IntersectsWith(rct0) Then
                            brush = brBlack
                            If bSelected Then
                                brush = brRed
                                pen = redPen
                            End If

                            If Len(ssrugg) Then e.Graphics.DrawString(ssrugg, fnt, brush, ptValue.X, ptValue.Y)
                        End If
                    End If
                End If
            End If
            If tipo <> enum_RLC.s2p Then
                ' Stores the value's hit area, widened 5 px to the left, for dblClick. It is
                ' refreshed only by painting, so editing by double-click depends on the element
                ' having been drawn.
                rctValue = New Rectangle(ptValue.X - 5, ptValue.Y, sz.Width + 5, sz.Height + 1)


            End If

        End If
salta:
        Return pt

    End Function
    ''' <summary>
    ''' Converts a local rectangle to canvas coordinates by adding location.
    ''' </summary>
    Function AddLoc(ByVal rct As Rectangle) As Rectangle
        Dim r As New Rectangle(New Point(rct.X + Me.location.X, Me.location.Y + rct.Y), rct.Size)
        Return r

    End Function
    ''' <summary>
    ''' Kinds without a value (wires, oblique lines, ground, source, text) always report 0. An unset
    ''' R, L or C reports the last value set for its kind, and an unset link reports 1.
    ''' </summary>
    Public Property value() As Double
        Get
            If tipo = enum_RLC.connector OrElse tipo = enum_RLC.ground OrElse tipo = enum_RLC.oblicuo OrElse tipo = enum_RLC.source OrElse tipo = enum_RLC.text Then value1 = 0
            If value1 = -1 Then
                If tipo = enum_RLC.C Then
                    value1 = lastCvalue
                ElseIf tipo = enum_RLC.R Then
                    value1 = lastRvalue
                ElseIf tipo = enum_RLC.L Then
                    value1 = lastLvalue
                ElseIf tipo = enum_RLC.link Then
                    value1 = 1
                End If
            End If
            Return value1
        End Get
        Set(ByVal value As Double)
            Dim sn As String = ""
            ' A link's coupling is clamped to the range 0.0001 to 1 and also pushed into its link
            ' dialog.
            If tipo = enum_RLC.link Then
                sn = "Link"
                If value < 0.0001 Then
                    value = 0.0001
                ElseIf value > 1 Then
                    value = 1
                End If
                If Not (oLink Is Nothing) Then
                    oLink.dlgLink.k = value
                End If
            ElseIf (value <= 0) Then
                If tipo = enum_RLC.C Then
                    value = 100
                ElseIf tipo = enum_RLC.L Then
                    value = 1000
                ElseIf tipo = enum_RLC.text Then
                    value = 0
                Else
                    value = 1
                End If
            End If
            Dim bDisp As Boolean = True

            ' Display text before the change, compared afterwards so that changes the rounded
            ' display cannot show are not recorded. For example, C 47.001 to 47.002 both display
            ' "47.00", so no undo step is saved.
            Dim sOldvalue As String = aStrValue()
            If value1 <> value Then
                If Math.Abs(value1 - value) > 1 AndAlso value1 <> -1 Then
                    'remember state
                    bDisp = True
                End If
                value1 = value
            End If
            ' Valueless kinds are forced back to 0 after the assignment.
            If tipo = enum_RLC.connector OrElse tipo = enum_RLC.ground OrElse tipo = enum_RLC.oblicuo OrElse tipo = enum_RLC.source OrElse tipo = enum_RLC.text Then value1 = 0
            ' Remembers the value per kind so the next new element of that kind starts with it.
            If tipo = enum_RLC.C Then
                sn = "C="
                lastCvalue = value
            ElseIf tipo = enum_RLC.R Then
                sn = "R="
                lastRvalue = value
            ElseIf tipo = enum_RLC.L Then
                sn = "L="
                lastLvalue = value
            End If
            If sn.Length Then
                ' An undo step named like "R= 150 Ω" is recorded only when the state array exists,
                ' curCirc is inside it, its entry and the main form are present, and the displayed
                ' text changed. Any exception while saving is swallowed.
                If Not (Windipoles.state Is Nothing) AndAlso Windipoles.curCirc < Windipoles.state.Length Then
                    If Not Windipoles.state(Windipoles.curCirc) Is Nothing Then
                        Try
                            If Not Windipoles.wd Is Nothing AndAlso bDisp Then
                                Dim sNewValue As String = aStrValue()
                                If sOldvalue <> sNewValue Then Windipoles.state(Windipoles.curCirc).guardaEstado(sn + " " + aStrValue, False)
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maps the menu item name to a kind letter. The connector item and unknown items leave it
    ''' empty, which chType treats as a wire.
    ''' </summary>
    Private Sub Tipo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim name As String = CStr(sender.name)
        Dim stipoNuevo As String = ""
        Select Case name
            Case "ConectorToolStripMenuItem"
            Case "RToolStripMenuItem"
                stipoNuevo = "R"
            Case "InductanceToolStripMenuItem"
                stipoNuevo = "L"
            Case "CapacitorToolStripMenuItem"
                stipoNuevo = "C"
        End Select
        chType(stipoNuevo)
    End Sub
    ''' <summary>
    ''' Changes the kind and rebuilds the geometry between the element's current absolute endpoints,
    ''' keeping its orientation. Nothing happens if the kind is unchanged.
    ''' </summary>
    Sub chType(ByVal sNewType As String)
        Dim nOrientation As Integer = 0
        Dim tipoNue As Integer = 0
        Select Case sNewType
            Case ""
                tipoNue = enum_RLC.connector
            Case "R"
                tipoNue = enum_RLC.R
            Case "L"
                tipoNue = enum_RLC.L
            Case "C"
                tipoNue = enum_RLC.C
        End Select
        If tipo = tipoNue Then Exit Sub
        tipo = CType(tipoNue, enum_RLC)
        Nuevo2(Point.Add(location, ptLinea(0)), Point.Add(location, ptLinea(1)))
    End Sub

    ''' <summary>
    ''' Edits the value from an input box, or from newValue when one is given. It returns True when
    ''' the click was handled. The static bEn stops a second edit from starting while one is open.
    ''' </summary>
    Public Overridable Function dblClick(ByVal e As MouseEventArgs, Optional newValue As String = "") As Boolean
        Static bEn As Boolean = False
        Dim bRet As Boolean = False
        If bEn = True Then Return False
        bEn = True

        Try
            If tipo = enum_RLC.link Then
                If tipo = enum_RLC.link Then
                    ' A double-click on the link's control is left to mouseDown and is not treated
                    ' as an edit.
                    If (If(isHoriz, rctML, rctML2)).Contains(Point.Subtract(e.Location, location)) Then
                        Return False
                    End If
                End If
                bRet = oLink.dblClickLink(e, newValue)
                ' Returns inside the Try still run the Finally block, which clears bEn.
                panel1.Invalidate(rctPinta())
                Return bRet

            ElseIf Len(newValue) Then

            ElseIf tipo = enum_RLC.connector Then
                Return False
            Else
                If Not e Is Nothing Then
                    ' Without newValue, the click must fall inside the value text area that pinta
                    ' last stored, converted to local coordinates.
                    If Not (rctContienePt(rctValue, Point.Subtract(e.Location, location), Me)) Then
                        Return False
                    End If

                End If
                bRet = True
            End If
            Try
                Dim x1 As String = aStrValue()
                If x1 Is Nothing OrElse Len(x1) = 0 Then GoTo salta
                Dim sep As String = If(InStr(aStrValue, " "), " ", vbCrLf)
                Dim x() As String = Split(aStrValue(), sep)

                Dim s As String
                If Not e Is Nothing AndAlso newValue = "" Then
                    s = InputBox("New value: ", "Change value.", aStrValue)
                Else
                    s = newValue
                End If
                If Len(s) = 0 Then
                    bEn = False : Return bRet
                End If
                ' Upper-cases the input and removes spaces, then reads leading digits and dots as
                ' the number; the position of the last dot sets the scale. For example, "4.7K" for
                ' R reads 47 with the dot at 1 and stops at index 3, divides by 10^(3-1-1)=10 to
                ' get 4.7, then K multiplies it to 4700.
                s = Replace(UCase(s), " ", "")
                Dim i As Integer = 0 'position
                Dim dPos As Integer = -1
                Dim value As Decimal = 0

                While i < s.Length AndAlso ((s(i) >= "0"c AndAlso s(i) <= "9"c) OrElse s(i) = "."c)
                    If s(i) = "."c Then
                        dPos = i
                    Else
                        value = value * 10 + Decimal.Parse(s(i))
                    End If
                    i += 1
                End While
                If dPos > -1 Then value = value / 10 ^ (i - 1 - dPos)
                ' Suffix letters scale to base units: K is kilo-ohm for R; N, U and M are nano,
                ' micro and milli in pF for C; U and M scale L and blocks into nH. The letter is
                ' found anywhere in the string, so "2UH" gives 2000 nH, "10NH" stays 10, and "1H"
                ' gives 1e9.
                If tipo = enum_RLC.R AndAlso InStr(s, "K") Then
                    value *= 1000
                ElseIf tipo = enum_RLC.C AndAlso InStr(s, "N") Then
                    value *= 1000
                ElseIf tipo = enum_RLC.C AndAlso InStr(s, "U") Then
                    value *= 1000000
                ElseIf tipo = enum_RLC.C AndAlso InStr(s, "M") Then
                    value *= 1000000000
                ElseIf tipo = enum_RLC.C AndAlso InStr(s, "P") Then
                    value *= 1
                ElseIf (tipo = enum_RLC.L OrElse tipo = enum_RLC.s2p) AndAlso InStr(s, "U") Then
                    value *= 1000
                ElseIf (tipo = enum_RLC.L OrElse tipo = enum_RLC.s2p) AndAlso InStr(s, "M") Then
                    value *= 1000000
                ElseIf tipo = enum_RLC.L AndAlso InStr(s, "N") Then
                    value *= 1
                ElseIf tipo = enum_RLC.L AndAlso InStr(s, "U") Then
                    value *= 1000
                ElseIf tipo = enum_RLC.L AndAlso InStr(s, "M") Then
                    value *= 1000000
                ElseIf tipo = enum_RLC.L AndAlso InStr(s, "H") Then
                    value *= 1000000000
                End If
                Me.value = value
                ' Input without Q resets Q to 200. Otherwise Q is removed and the trailing digits
                ' are read right to left; for example, "10NHQ80" becomes "10NH80" and yields Q=80,
                ' while a tail of "12.5" yields 12.5 because reaching the dot divides the digits
                ' collected so far.
                If (tipo = enum_RLC.L OrElse tipo = enum_RLC.s2p) AndAlso InStr(s, "Q") = 0 Then
                    Q = 200
                ElseIf (tipo = enum_RLC.L OrElse tipo = enum_RLC.s2p) Then
                    s = Replace(s, "Q", "")
                    value = 0
                    Dim p As Integer = s.Length - 1
                    Dim pesoActual As Double = 1
                    value = 0
                    While p <> 0 AndAlso ((s(p) >= "0"c AndAlso s(p) <= "9"c) OrElse s(p) = "."c)
                        If s(p) = "."c Then
                            value = value / pesoActual
                            pesoActual = 1
                        Else
                            value = value + (pesoActual * Integer.Parse(s(p)))
                            pesoActual *= 10
                        End If
                        p -= 1
                    End While
                    Q = value
                End If
                bRet = True
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
            End Try
        Catch
        Finally
            bEn = False
        End Try
salta:
        Return bRet

    End Function

    ''' <summary>
    ''' Gives the element's area in canvas coordinates for invalidation and selection. It starts
    ''' from the client rectangle with negative sizes flipped, then overrides the size by kind: lead
    ''' length for R/L/C, lead plus image for ground, image size less 7 px height for blocks, and
    ''' image width plus 25 for links.
    ''' </summary>
    Function rctPinta(Optional ByVal bAddScrolling As Boolean = False, Optional pare As SplitterPanel = Nothing) As Rectangle
        Dim rct As Rectangle = C_Pt.normalizedRct(clientRectangle.Location, Point.Add(clientRectangle.Location, clientRectangle.Size))
        rct.X += location.X
        rct.Y += location.Y
        ' Flipping a negative height or width keeps the same area but makes the size positive.
        If rct.Height < 0 Then
            rct.Y += rct.Height
            rct.Height = -rct.Height
        End If
        If rct.Width < 0 Then
            rct.X += rct.Width
            rct.Width = -rct.Width
        End If

        Select Case tipo
            Case enum_RLC.R, enum_RLC.L, enum_RLC.C
                If bHoriz Then
                    Dim d As Integer = Math.Abs(ptLinea(0).X - ptLinea(1).X)
                    rct.Width = d
                Else
                    Dim d As Integer = Math.Abs(ptLinea(0).Y - ptLinea(1).Y)
                    rct.Height = d
                End If

            Case enum_RLC.ground
                If bHoriz Then
                    Dim d As Integer = Math.Abs(ptLinea(1).X + imgComp.Width)
                    rct.Width = d
                Else
                    Dim d As Integer = (Math.Abs(ptLinea(1).Y + imgComp.Height))
                    rct.Height = d
                End If

            Case enum_RLC.oblicuo

            Case enum_RLC.s2p
                rct.Size = New Size(imgComp.Width, imgComp.Height - 7)
            Case enum_RLC.link
                rct.Size = New Size(imgComp.Width + 25, imgComp.Height)
            Case enum_RLC.connector

            Case enum_RLC.text


            Case enum_RLC.source
        End Select

        ' When bAddScrolling is True and panel1 is set, pare must be supplied because its scroll
        ' offsets are subtracted.
        If Not panel1 Is Nothing AndAlso bAddScrolling Then
            rct.X -= pare.HorizontalScroll.Value
            rct.Y -= pare.VerticalScroll.Value
        End If
        ' Enforces a 4x4 minimum so thin wires can still be hit and repainted; for example, a
        ' horizontal wire with client height 3 gets height 4.
        If rct.Width < 4 Then rct.Width = 4
        If rct.Height < 4 Then rct.Height = 4

        Return rct
    End Function

    ''' <summary>
    ''' Hit-tests pt against rct, where both must use the same coordinate frame. An oblique line
    ''' counts as a hit within 5 px vertically of the diagonal at pt.X; the diagonal rises instead
    ''' of falls when the line's end is above its start. For example, with rct (0,0,100,50) and pt
    ''' (40,22), yy=20, so it is a hit.
    ''' </summary>
    Shared Function rctContienePt(ByVal rct As Rectangle, ByVal pt As Point, ByVal rlc As C_RLC) As Boolean
        If rlc.tipo = enum_RLC.oblicuo Then
            Dim p0 As Point = New Point(rct.Location)
            Dim p1 As Point = New Point(rct.X + rct.Width, rct.Y + rct.Height)
            If rlc.ptLinea(1).Y < 0 Then p0 = New Point(rct.Location.X, rct.Location.Y + rct.Height) : p1 = New Point(rct.X + rct.Width, rct.Y)
            Dim yy As Double = p0.Y + CType(((pt.X - p0.X) * (p1.Y - p0.Y)), Double) / (p1.X - p0.X)

            If rct.X <= pt.X AndAlso pt.X <= rct.X + rct.Width AndAlso Math.Abs(pt.Y - yy) < 5 Then
                Return True
            Else
                Return False
            End If
        Else
            If Not rlc.tipo = enum_RLC.connector Then
                If rct.X <= pt.X AndAlso pt.X <= rct.X + rct.Width AndAlso rct.Y <= pt.Y AndAlso
                    pt.Y <= rct.Y + rct.Height Then Return True
            Else
                ' Wires get a tolerance band around the thin line: 9 px before and 8 px after the
                ' line across its axis. Horizontal wires are tested against the vertical band
                ' first.
                If rlc.isHoriz AndAlso rct.X <= pt.X AndAlso pt.X <= rct.X + rct.Width AndAlso rct.Y - 9 <= pt.Y AndAlso pt.Y <= rct.Y + rct.Height + 8 Then Return True
                If rct.X - 9 <= pt.X AndAlso pt.X <= rct.X + rct.Width + 8 AndAlso rct.Y <= pt.Y AndAlso pt.Y <= rct.Y + rct.Height Then Return True
            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' Sets location so that ptLinea(0) lands on pos, which is snapped to the grid unless this is
    ''' text or bAprox2Grid is False. For example, pos (100,40) with ptLinea(0) at (0,17) gives
    ''' location (100,23).
    ''' </summary>
    Sub moveTo(ByVal pos As Point, ByVal bGetMiddlePoint As Boolean, Optional bAprox2Grid As Boolean = True)
        If bAprox2Grid AndAlso tipo <> enum_RLC.text Then pos = C_Pt.ptNearest2Grid(pos)
        If tipo = enum_RLC.connector Then
            location1.X = pos.X - ptLinea(0).X
            location1.Y = pos.Y - ptLinea(0).Y

        Else
            location1.X = pos.X - ptLinea(0).X
            location1.Y = pos.Y - ptLinea(0).Y

        End If

        If bGetMiddlePoint Then
            If bHoriz Then
                ' Optionally centres the element on pos along its axis. Half of an odd client
                ' size, such as 30.5 for 61, is rounded with banker's rounding when stored back
                ' into the Integer coordinate.
                location1.X -= CType(clientRectangle.Width / 2, Double)
            Else
                location1.Y -= CType(clientRectangle.Height / 2, Double)
            End If
        End If
        ' A negative coordinate is replaced by a random offset from 0 to 15, which keeps the
        ' element on the canvas.
        If location1.X < 0 Then
            Dim rr As New System.Random()
            location1.X = rr.NextDouble * 15
        End If
        If location1.Y < 0 Then
            Dim rr As New System.Random()
            location1.Y = rr.NextDouble * 15
        End If
    End Sub

    ''' <summary>
    ''' Subtracts the offset, so a positive increment moves the element left or up.
    ''' </summary>
    Sub incrPos(ByVal incr As Point)
        location1.X -= incr.X
        location1.Y -= incr.Y
    End Sub

    ''' <summary>
    ''' Returns the selected elements in their original order, growing the result by one slot for
    ''' each match.
    ''' </summary>
    Shared Function vSelected(ByVal vRLC() As C_RLC) As C_RLC()
        Dim v(-1) As C_RLC
        Dim i As Integer
        For i = 0 To vRLC.Length - 1
            If vRLC(i).bSelected Then
                ReDim Preserve v(v.Length)
                v(v.Length - 1) = vRLC(i)
            End If
        Next
        Return v
    End Function

    'esta sub debe estar en la forma
    Public Overridable Function mouseDown(ByVal wd As Windipoles, ByVal e As MouseEventArgs) As Rectangle
        Try
            Dim rctIncr As New Rectangle(0, 0, 0, 0)
            Dim pt As Point = Point.Subtract(e.Location, location)
            pt = Point.Add(pt, New Point(wd.panel1.HorizontalScroll.Value, wd.panel1.VerticalScroll.Value))
            Dim rct As Rectangle = If(tipo = enum_RLC.s2p, rctML2, rctML)
            If tipo = enum_RLC.link Then
                rct = If(isHoriz, rctML, rctML2)
            End If
            If (rct.Contains(pt)) Then

                If tipo = enum_RLC.link Then
                    Incr = CInt(IIf((pt.Y <= (rctML.Y + rctML.Height) / 2), 1, -1))
                    incrDb = Math.Abs(incrDb) * Incr
                Else
                    If bHoriz Then
                        ' For horizontal R/L/C the left half decreases and the right half
                        ' increases; for vertical ones the upper half increases and the lower half
                        ' decreases.
                        Incr = CInt(IIf((pt.X <= rctML.X + rctML.Width / 2), -1, 1))
                    Else
                        Incr = CInt(IIf((pt.Y <= rctML.Y + rctML.Height / 2), 1, -1))
                    End If
                    Incr = Round(Incr, 0)
                    ' Scales the step to about 1% of the value. For example, value 4700 gives
                    ' 10^(3.672-2) ≈ 47, so Incr becomes 47 or -47, and a negative step is then
                    ' pushed one further to -48; for value 50 the step stays ±1, with -1 becoming
                    ' -2.
                    If value > 100 Then Incr *= (10 ^ (Math.Log10(value) - 2))
                    If Incr > 0 Then
                        Incr = Round(Incr, 2)

                    Else
                        Incr = Round(Incr - 1, 2)
                    End If

                End If
                rctIncr = rctValue
                rctIncr.X += location.X
                rctIncr.Y += location.Y
            End If
            Return rctIncr
        Catch ex As Exception
        End Try

    End Function

    'esta sub debe estar en la forma
    Shared Sub deselectAll(ByVal vRLC() As C_RLC)
        ' Clears selection in the given array and in the current circuit's vFr entries. Before
        ' that it compacts every vFr row by removing Nothing entries, and it records a
        ' "Select/move" undo step if anything had been selected.
        Dim i As Integer
        Dim bDispMsj As Boolean = False
        For i = 0 To vRLC.Length - 1
            If vRLC(i).bSelected Then bDispMsj = True
            vRLC(i).bSelected = False
        Next

        ' Skips the vFr part when there are no rows, curCirc is out of range, or the current row
        ' is Nothing.
        If Windipoles.vFr.Length = 0 OrElse Windipoles.curCirc >= Windipoles.vFr.Length OrElse Windipoles.vFr(Windipoles.curCirc) Is Nothing Then GoTo La_otra
        For i = Windipoles.vFr.GetLength(0) - 1 To 0 Step -1  'por si alguno fue borrado durante el process of undo
siguiente1:
            Dim j As Integer
            For j = 0 To Windipoles.vFr(i).Length - 1
                ' Shifts later entries left over the Nothing slot, shrinks the row by one, and
                ' rescans the row from its start. For example, [a, Nothing, b] becomes [a, b], and
                ' a row whose only entry is Nothing becomes empty.
                If Windipoles.vFr(i)(j) Is Nothing Then
                    Dim n As Integer = j
                    For n = j To Windipoles.vFr(i).Length - 2
                        Windipoles.vFr(i)(n) = Windipoles.vFr(i)(n + 1)
                    Next
                    ReDim Preserve Windipoles.vFr(i)(Windipoles.vFr(i).Length - 2)
                    GoTo siguiente1
                End If
            Next
        Next
        For i = 0 To Windipoles.vFr(Windipoles.curCirc).Length - 1
            If Windipoles.vFr(Windipoles.curCirc)(i).bSelected Then bDispMsj = True
            Windipoles.vFr(Windipoles.curCirc)(i).bSelected = False
        Next
La_otra:
        Try
            If Windipoles.state Is Nothing Then Exit Try
            If bDispMsj Then
                If Not (Windipoles.state(Windipoles.curCirc) Is Nothing) Then Windipoles.state(Windipoles.curCirc).guardaEstado("Select/move", False)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rubber-band selection by touch: any element whose area intersects rct is selected. Setting
    ''' bSelected cascades to the rest of a load or source group.
    ''' </summary>
    Shared Sub selectRectangle(ByVal rct As Rectangle)

        Dim i As Integer
        For i = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
            With Windipoles.vRLC(Windipoles.curCirc)(i)
                If .tipo = enum_RLC.oblicuo Then
                    ' Oblique lines first need their unscrolled bounds to meet rct; they are then
                    ' tested against the rectangle's two diagonals.
                    If Not .rctPinta().IntersectsWith(rct) Then
                        Continue For
                    End If
                    Dim rct0 As Rectangle = .rctPinta(True, My.Forms.Windipoles.SplitContainer1.Panel1)
                    Dim p0 As Point = New Point(rct0.Location)
                    Dim p1 As Point = New Point(rct0.X + rct0.Width, rct0.Y + rct0.Height)
                    If .ptLinea(1).Y < 0 Then p0 = New Point(rct0.Location.X, rct0.Location.Y + rct0.Height) : p1 = New Point(rct0.X + rct0.Width, rct0.Y)
                    ' Intersects the element's line y = m*x + b with the rectangle's diagonal. For
                    ' example, a line from (0,0) to (100,100) has m=1 and b=0, and a rectangle
                    ' (40,0,20,100) has m2=5 and b2=-200, giving xo=50 and yo=50 inside the
                    ' rectangle, so the line is selected.
                    Dim m As Double = (p1.Y - p0.Y) / (p1.X - p0.X)
                    Dim b As Double = p0.Y - m * p0.X
                    Dim p00 As Point = New Point(rct.Location)
                    Dim p11 As Point = New Point(rct.X + rct.Width, rct.Y + rct.Height)
                    Dim m2 As Double = (p11.Y - p00.Y) / (p11.X - p00.X)
                    Dim b2 As Double = p00.Y - m2 * p00.X
                    Dim xo As Double = -(b2 - b) / (m2 - m)
                    Dim yo As Double = m * xo + b
                    If rct.X <= xo AndAlso xo < rct.X + rct.Width AndAlso rct.Y <= yo AndAlso yo <= rct.Y + rct.Height Then
                        .bSelected = True : Continue For
                    End If
                    ' Second diagonal, running from the bottom-left to the top-right corner of
                    ' rct.
                    Dim p22 As Point = New Point(rct.Location.X, rct.Location.Y + rct.Height)
                    Dim p33 As Point = New Point(rct.X + rct.Width, rct.Y)
                    If .ptLinea(1).Y < 0 Then p22 = New Point(rct.Location.X, rct.Location.Y + rct.Height) : p33 = New Point(rct.X + rct.Width, rct.Y)
                    Dim m3 As Double = (p33.Y - p22.Y) / (p33.X - p22.X)
                    Dim b3 As Double = p22.Y - m3 * p22.X
                    xo = -(b3 - b) / (m3 - m)
                    yo = m * xo + b
                    If rct.X <= xo AndAlso xo < rct.X + rct.Width AndAlso rct.Y <= yo AndAlso yo <= rct.Y + rct.Height Then
                        .bSelected = True : Continue For
                    End If
                Else
                    If .rctPinta().IntersectsWith(rct) Then
                        .bSelected = True
                    End If
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Selection by containment: an element is selected only if it lies fully inside rct. Sources
    ''' and elements labelled "load" (any case) are collected first and selected only when every one
    ''' of them is inside.
    ''' </summary>
    Shared Sub selectInsideRectangle(ByVal rct As Rectangle)
        Dim vSource(-1) As C_RLC
        Dim vLoad(-1) As C_RLC
        Dim s_is As Integer = -1
        Dim s_il As Integer = -1
        Dim i As Integer
        For i = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
            With Windipoles.vRLC(Windipoles.curCirc)(i)
                Dim v As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(i)
                Dim rct2 As Rectangle = .rctPinta(True, My.Forms.Windipoles.SplitContainer1.Panel1)
                Select Case .tipo
                    Case enum_RLC.R, enum_RLC.L, enum_RLC.C, enum_RLC.connector, enum_RLC.ground
                        ' R, L, C, wires and grounds are tested with a rectangle from the
                        ' element's origin sized by its lead extent, not its full image area.
                        Dim rct2Line As New Rectangle(rct2.X, rct2.Y, .ptLinea(1).X, .ptLinea(1).Y)
                        If .tipo = enum_RLC.source Then
                            s_is += 1
                            ReDim Preserve vSource(s_is)
                        ElseIf LCase(.text) = "load" Then
                            s_il += 1
                            ReDim Preserve vLoad(s_il)
                        End If
                        If rct.Contains(rct2Line) Then
                            If .tipo = enum_RLC.source Then
                                vSource(s_is) = v
                            ElseIf LCase(.text) = "load" Then
                                vLoad(s_il) = v
                            Else
                                .bSelected = True
                            End If
                        End If

                    Case enum_RLC.text
                        If LCase(.text) = "load" Then
                            s_il += 1
                            ReDim Preserve vLoad(s_il)
                            If rct.Contains(rct2) Then vLoad(s_il) = v
                        Else
                            If rct.Contains(rct2) Then
                                .bSelected = True
                            End If
                        End If

                    Case Else
                        If rct.Contains(rct2) Then
                            .bSelected = True
                        End If
                End Select
            End With
        Next
        ' After a full loop the For variable ends at s_is+1, so i > s_is means no slot was left
        ' Nothing. With no sources, s_is is -1, i ends at 0, and the selection loop does not run.
        For i = 0 To s_is
            If vSource(i) Is Nothing Then Exit For
        Next
        If i > s_is Then
            For i = 0 To s_is
                vSource(i).bSelected = True
            Next
        End If
        ' Same check for load items; for example, two load items with the second outside rct leave
        ' vLoad(1) as Nothing, so neither is selected.
        For i = 0 To s_il
            If vLoad(i) Is Nothing Then Exit For
        Next
        If i > s_il Then
            For i = 0 To s_il
                vLoad(i).bSelected = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws bmp mirrored by passing DrawImage three destination points (upper-left, upper-right,
    ''' lower-left). With flipX the upper-left corner goes to (x+width, y) and the upper-right to
    ''' (x, y), which mirrors the image within the same box.
    ''' </summary>
    Sub flipImage(ByVal gr As Graphics, ByVal bmp As Bitmap, ByVal x As Single, ByVal y As Single, ByVal flipX As Boolean, ByVal flipY As Boolean)
        'http://www.codeproject.com/KB/GDI-plus/FlipImageAlongAxis.aspx?msg=1595924
        Dim x1 As Single = x
        Dim y1 As Single = y
        Dim x2 As Single = x - bmp.Width
        Dim y2 As Single = y
        Dim x3 As Single = x
        Dim y3 As Single = y + bmp.Height

        If (flipX) Then
            x1 = x + bmp.Width
            x2 = x
            x3 = x1
        End If
        If (flipY) Then
            y1 = y + bmp.Height
            y2 = y1
            y3 = y
        End If
        Dim ptsDest() As Point = {New Point(x1, y1), _
                                  New Point(x2, y2), _
                                  New Point(x3, y3)}
        gr.DrawImage(bmp, ptsDest)
    End Sub

    ''' <summary>
    ''' Linear search of the current circuit by ID. It returns Nothing when the circuit array is
    ''' Nothing or no element matches. Reading ID can generate one for elements that had none.
    ''' </summary>
    Shared Function getRLCByID(ByVal id As Long) As C_RLC
        Dim i As Integer
        Dim curCirc As Integer = Windipoles.curCirc
        If Windipoles.vRLC(curCirc) Is Nothing Then
            Return Nothing
        End If
        For i = 0 To Windipoles.vRLC(curCirc).Length - 1
            If Windipoles.vRLC(curCirc)(i).ID = id Then Return Windipoles.vRLC(curCirc)(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects the current circuit's elements of the given kind, skipping members of the source
    ''' and load groups. An exception during the scan returns the elements gathered so far.
    ''' </summary>
    Shared Function getID_tipo(ByVal tipo As enum_RLC) As C_RLC()
        Dim vID(-1) As C_RLC
        Dim times As Integer = 0
        Try
            Dim iCirc As Integer = Windipoles.curCirc
            If Windipoles.vRLC(iCirc) Is Nothing Then Exit Try
            Dim i As Integer
            For i = 0 To Windipoles.vRLC(iCirc).Length - 1
                Dim rlc As C_RLC = Windipoles.vRLC(iCirc)(i)
                If rlc.tipo = (tipo) AndAlso Not rlc.group = enum_groupRLC.source AndAlso rlc.group <> enum_groupRLC.load Then
                    ReDim Preserve vID(times)
                    vID(times) = Windipoles.vRLC(iCirc)(i)
                    times += 1

                End If
            Next
        Catch ex As Exception
        End Try
        Return vID
    End Function
End Class
End Namespace
