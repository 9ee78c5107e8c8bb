' Maintains the circuit's connection nodes: each C_Pt is a grid-snapped position where component
' terminals meet, with parallel lists of the attached C_RLC components and which terminal of each
' lands there. recrearC_Pt rebuilds the current circuit's node array in Windipoles from every
' component's terminal positions and fills the shared NdOpuestos table, which links each node slot
' to the opposite terminal of the same component. set2ConectedV then walks that table to spread a
' voltage across wire-connected nodes. The older rebuild, recrearC_PtOLDbo, keeps the previous
' array in oldPt, which Invalidate and pintaBackground use to erase old markers before pinta draws
' the current ones. ptNearest2Grid is the snapping rule used by the constructor, both rebuilds and
' the vertex lookups.
Imports System.Globalization

Namespace WinDipoles
Public Class C_Pt
    Delegate Sub vPtChgEventHandler(ByVal vPt() As C_Pt)
    ''' <summary>
    ''' Raised only by recrearC_PtOLDbo, with the rebuilt node array, when the node count or any
    ''' node's attached-component count differs from oldPt.
    ''' </summary>
    Public Shared Event vPtChg As vPtChgEventHandler
    ''' <summary>
    ''' The position is always snapped, so Parse also re-snaps a stored point; stored points are
    ''' already snapped and come back unchanged.
    ''' </summary>
    Sub New(ByVal point As Point)
        pt1 = ptNearest2Grid(point)
    End Sub

    ''' <summary>
    ''' Node array from before the last recrearC_PtOLDbo call. It starts empty, so Invalidate and
    ''' pintaBackground do nothing until a rebuild has run.
    ''' </summary>
    Shared oldPt() As C_Pt = New C_Pt() {}

    Property size As Size
        Get
            Return size1
        End Get
        Set(value As Size)
            ' Stores a fresh Size built from the given one rather than the argument itself.
            size1 = New Size(value)
        End Set
    End Property

    Property color As Color
        Get
            Return clr
        End Get
        Set(value As Color)
            clr = value
        End Set
    End Property

    Property pt() As Point
        Get
            Return pt1
        End Get
        Set(ByVal value As Point)
            pt1 = value
        End Set
    End Property


    Property index As Integer
        Get
            Return index1
        End Get
        Set(ByVal value As Integer)
            ' Pushes the shared counter past any larger index it is given. With indexG at 0,
            ' setting 5 makes it 6; setting 6 afterwards leaves it at 6, because the test is
            ' strictly greater.
            If value > indexG Then
                indexG = value + 1
            End If
            index1 = value
        End Set
    End Property

    Shared indexG As Integer = 0
    Private pt1 As Point
    ''' <summary>
    ''' Not read anywhere in this class.
    ''' </summary>
    Public vPt() As Point = New Point() {}
    Private index1 As Integer
    Private tipo1 As enum_tipoC_Pt = enum_tipoC_Pt.square
    Private size1 As Size = New Size(2, 2)
    Private clr As Color = Color.Black
    ''' <summary>
    ''' vRLC and iRLC are parallel: slot k holds an attached component and which of its terminals
    ''' (its ptLinea index) touches this node. NdOpuestos is indexed by the same slot.
    ''' </summary>
    Public vRLC() As C_RLC = New C_RLC() {}
    Private iRLC() As Integer = New Integer() {}
    Private bAllowDel As Boolean = True
    Public bSelected As Boolean = False
    Public tipo As enum_RLC

    ''' <summary>
    ''' -99 marks a node whose voltage has not been assigned yet; set2ConectedV only visits nodes
    ''' still holding this value.
    ''' </summary>
    Public Shared voltsInit As Integer = -99
    Public volts As Double = voltsInit
    ''' <summary>
    ''' Indexes of all nodes joined to this one by wires, filled by the top-level set2ConectedV
    ''' call. Every node in one group refers to the same array instance.
    ''' </summary>
    Public vNdWires() As Integer = New Integer() {}
    Public Shared voltsSrc As Integer = 1


    ''' <summary>
    ''' Writes seven CRLF-separated lines: the header "Point (index):", X, Y, width, height, the
    ''' ARGB colour and bAllowDel. Parse reads them back by that position.
    ''' </summary>
    Public Function aStr() As String

        Return Join(New String() {String.Format("Point ({0}):", index),
                                  pt1.X.ToString, pt1.Y.ToString,
                                  size1.Width.ToString, size1.Height.ToString,
                                  clr.ToArgb.ToString, bAllowDel.ToString}, vbCrLf)
    End Function

    Shared us As New CultureInfo("en-US", False)
    Shared Function Parse(e1 As String) As C_Pt
        Dim pt As New Point(Integer.Parse(Split(e1, vbCrLf)(1)), Integer.Parse(Split(e1, vbCrLf)(2)))
        Dim v As String() = Split(e1, vbCrLf)
        ' The index is the text between the first "(" and the following ")" of the header line.
        Dim index As String = Split(v(0), "(")(1)
        index = Split(index, ")")(0)
        ' Setting .index here also advances indexG, so loaded points keep later new indexes above
        ' them.
        Dim c As New C_Pt(pt) With {.index = Integer.Parse(index),
            .size = New Size(Integer.Parse(v(3)), Integer.Parse(v(4))),
            .color = Color.FromArgb(Integer.Parse(v(5))),
            .bAllowDel = Boolean.Parse(v(6))
        }
        Return c
    End Function

    ''' <summary>
    ''' Both branches compute the same thing. For each axis it takes the multiples of 10 nearest to
    ''' the value and to the value plus 5, picks the closest of the four resulting corners by
    ''' distance, and returns it shifted by -1 on both axes. For (23,47) the candidates are (20,50)
    ''' and (30,50); (20,50) is nearer, so the result is (19,49). Snapping (19,49) again gives the
    ''' same point, so already-snapped positions stay stable.
    ''' </summary>
    Public Shared Function ptNearest2Grid(pt As Point) As Point
        Dim x0 As Integer = pt.X
        Dim x1 As Integer = pt.X
        Dim y0 As Integer = pt.Y
        Dim y1 As Integer = pt.Y
        Const bufferRot As Integer = 5
        If Control.MouseButtons = MouseButtons.None Then
            x0 = 10 * (Math.Round((pt.X) / 10))
            x1 = 10 * Math.Round((bufferRot + pt.X) / 10)
            y0 = 10 * (Math.Round((pt.Y) / 10))
            y1 = 10 * Math.Round((bufferRot + pt.Y) / 10)

        Else
            x0 = 10 * Math.Round((pt.X) / 10)
            x1 = 10 * Math.Round((bufferRot + pt.X) / 10)
            y0 = 10 * Math.Round((pt.Y) / 10)
            y1 = 10 * Math.Round((bufferRot + pt.Y) / 10)
        End If
        ' The four corners can coincide, for example when the value and the value plus 5 round to
        ' the same multiple.
        Dim Ptsgrid() As Point = New Point() {New Point(x0, y0), New Point(x0, y1), New Point(x1, y0), New Point(x1, y1)}
        Dim d(Ptsgrid.Length - 1) As Double
        Dim ind(Ptsgrid.Length - 1) As Integer
        For i = 0 To d.Length - 1
            d(i) = Math.Sqrt(Math.Pow(Ptsgrid(i).X - pt.X, 2) + Math.Pow(Ptsgrid(i).Y - pt.Y, 2))
            ind(i) = i
        Next
        ' Sorting the distances carries the candidate indexes along, so ind(0) is the nearest
        ' corner.
        Array.Sort(d, ind)
        Dim pos As New Point(Ptsgrid(ind(0)).X - 1, Ptsgrid(ind(0)).Y - 1)
        Return pos

    End Function

    ''' <summary>
    ''' Older node rebuild. Here ptLinea indexes run from 0 to npt inclusive, so s2p and link give 4
    ''' terminals, ground and source give 1, and everything else gives 2.
    ''' </summary>
    Public Shared Sub recrearC_PtOLDbo()
        Dim nDis As Integer
        Dim vRLC As C_RLC() = Windipoles.vRLC(Windipoles.curCirc)
        Dim vPt As C_Pt() = Windipoles.vPt(Windipoles.curCirc)
        Try
            ' Keeps the previous array for the erase pass. The rebuild below fills a new array, so
            ' the old one is left untouched.
            oldPt = vPt       'For pintaBackground
            Dim vPtNew As C_Pt() = New C_Pt() {}
            vPt = vPtNew
            Dim bChanged As Boolean = False
            For n = 0 To vRLC.Length - 1
                If vRLC(n).tipo = enum_RLC.text Then Continue For
                Dim pt As New Point(vRLC(n).location)
                Dim tipo As enum_RLC = enum_RLC.empty
                Dim npt As Integer = 1
                If vRLC(n).tipo = enum_RLC.s2p OrElse
                    vRLC(n).tipo = enum_RLC.link Then npt = 3
                If vRLC(n).tipo = enum_RLC.ground OrElse
                    vRLC(n).tipo = enum_RLC.source Then npt = 0
                For i = 0 To npt
                    Dim ptAdd As Point = Point.Add(pt, vRLC(n).ptLinea(i))
                    ptAdd = ptNearest2Grid(ptAdd)
                    ' An existing node at the same snapped position gets this component appended.
                    ' Otherwise a new node is created with it as its first entry.
                    For j = 0 To vPt.Length - 1
                        If vPt(j).pt.X = ptAdd.X AndAlso
                            vPt(j).pt.Y = ptAdd.Y Then
                            nDis = vPt(j).vRLC.Length
                            ReDim Preserve vPt(j).vRLC(nDis)
                            ReDim Preserve vPt(j).iRLC(nDis)
                            vPt(j).vRLC(nDis) = vRLC(n)
                            vPt(j).iRLC(nDis) = i
                            GoTo seguir
                        End If
                    Next
                    ReDim Preserve vPt(vPt.Length)
                    vPt(vPt.Length - 1) = New C_Pt(ptAdd)
                    ReDim Preserve vPt(vPt.Length - 1).vRLC(0)
                    ReDim Preserve vPt(vPt.Length - 1).iRLC(0)
                    vPt(vPt.Length - 1).vRLC(0) = vRLC(n)
                    vPt(vPt.Length - 1).iRLC(0) = i
seguir:
                Next
            Next
            ' Only counts are compared, so a node that moved without changing the counts raises no
            ' event.
            If vPt.Length <> oldPt.Length Then
                bChanged = True
            Else
                For n1 = 0 To vPt.Length - 1
                    If vPt(n1).vRLC.Length <> oldPt(n1).vRLC.Length Then
                        bChanged = True
                        Exit For
                    End If
                Next
            End If
            If bChanged Then
                RaiseEvent vPtChg(vPt)
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")

        Finally
        End Try
        ' These write-backs sit outside the Try block, so they run even after a logged exception,
        ' storing whatever was built so far.
        Windipoles.vRLC(Windipoles.curCirc) = vRLC
        Windipoles.vPt(Windipoles.curCirc) = vPt
    End Sub

    ''' <summary>
    ''' Marks a 3x3 area centred on each old node position for repaint. No scroll offset is applied.
    ''' </summary>
    Public Shared Sub Invalidate(ByVal panel1 As Panel, ByRef vRLC() As C_RLC, ByRef vPt() As C_Pt)

        For iVertex = 0 To oldPt.Length - 1
            panel1.Invalidate(New Rectangle(oldPt(iVertex).pt.X - 1,
                                  oldPt(iVertex).pt.Y - 1, 3, 3))
        Next
    End Sub
    Const tres As Integer = 3
    ''' <summary>
    ''' Loads the current circuit's nodes into the caller's vPt and draws each as a 3x3 square in
    ''' scrolled coordinates. It returns the extent needed to show them all.
    ''' </summary>
    Public Shared Function pinta(ByVal panel1 As Panel, ByVal gr As Graphics,
                           ByRef vRLC() As C_RLC, ByRef vPt() As C_Pt) As Point
        vPt = Windipoles.vPt(Windipoles.curCirc)
        Dim maxPt As New Point(0, 0)
        Dim scroll As New Point(Windipoles.scroll.X, Windipoles.scroll.Y)

        ' Prepending the negative scroll shifts everything drawn afterwards. The translation is
        ' still on gr when this returns.
        gr.TranslateTransform(-scroll.X, -scroll.Y, Drawing2D.MatrixOrder.Prepend)
        For iVertex = 0 To vPt.Length - 1

            If vPt(iVertex).bSelected Then
                gr.DrawRectangle(Pens.Red, vPt(iVertex).pt.X - 1, vPt(iVertex).pt.Y - 1, 3, 3)
            ElseIf vPt(iVertex).iRLC.Length < 2 Then
                Windipoles.bCurUnnconnected = True
                gr.DrawRectangle(Pens.Red, vPt(iVertex).pt.X - 1, vPt(iVertex).pt.Y - 1, 3, 3)
            Else
                gr.DrawRectangle(Pens.Black, vPt(iVertex).pt.X - 1, vPt(iVertex).pt.Y - 1, 3, 3)
            End If
            ' Keeps a 30-pixel margin past the furthest node. For nodes at (19,49) and (99,9) with
            ' scroll (10,0), the result is (129,79) minus the scroll, which is (119,79). With no
            ' nodes it returns the negated scroll.
            If vPt(iVertex).pt.X + 30 > maxPt.X Then maxPt.X = 30 + vPt(iVertex).pt.X
            If vPt(iVertex).pt.Y + 30 > maxPt.Y Then maxPt.Y = 30 + vPt(iVertex).pt.Y
        Next
        maxPt.X -= scroll.X
        maxPt.Y -= scroll.Y
        Return maxPt
    End Function


    ''' <summary>
    ''' Erases old node markers by drawing, over each 3x3 square of oldPt, the bitmap that
    ''' C_Rejilla.getGridBmp returns for that rectangle.
    ''' </summary>
    Public Shared Sub pintaBackground(ByVal gr As Graphics,
        ByRef vRLC() As C_RLC, ByVal vPt() As C_Pt)

        For iVertex = 0 To oldPt.Length - 1
            gr.DrawImage(C_Rejilla.getGridBmp(New Rectangle(oldPt(iVertex).pt.X - 1, oldPt(iVertex).pt.Y - 1, 3, 3)), New Point(oldPt(iVertex).pt.X - 1, oldPt(iVertex).pt.Y - 1))
        Next

    End Sub

    ''' <summary>
    ''' Exact match on the stored position with no snapping, so curPt must already be snapped.
    ''' </summary>
    Public Shared Function is_vPt(ByVal curPt As Point, ByVal vRLC() As C_RLC, ByVal vPt() As C_Pt,
           ByVal bSelect As Boolean) As Boolean
        Dim j As Integer
        For j = 0 To vPt.Length - 1
            If curPt.X = vPt(j).pt.X AndAlso
                curPt.Y = vPt(j).pt.Y Then
                Exit For
            End If
        Next
        If j >= vPt.Length Then Return False

        If bSelect Then
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same exact-position search as is_vPt, returning the node itself or Nothing when none
    ''' matches.
    ''' </summary>
    Public Shared Function get_vPt(ByVal curPt As Point, ByVal vRLC() As C_RLC, ByVal vPt() As C_Pt) As C_Pt
        Dim j As Integer
        For j = 0 To vPt.Length - 1
            If curPt.X = vPt(j).pt.X AndAlso
                curPt.Y = vPt(j).pt.Y Then
                Exit For
            End If
        Next
        If j >= vPt.Length Then Return Nothing

        Return vPt(j)

    End Function

    ''' <summary>
    ''' Returns the index of the first node whose snapped position equals posVertex, or -1. Stored
    ''' positions are already snapped, so this is in effect an exact comparison.
    ''' </summary>
    Public Shared Function getVertex(ByVal posVertex As Point, ByVal posMouse As Point,
                                     ByVal vRLC() As C_RLC, ByVal vPt() As C_Pt) As Integer
        Dim ind As Integer = -1
        For n As Integer = 0 To vPt.Length - 1
            Dim curVtx As New Point(vPt(n).pt)
            curVtx = ptNearest2Grid(curVtx)
            If posVertex.X = curVtx.X AndAlso posVertex.Y = curVtx.Y Then
                ind = n
                Exit For
            End If
        Next
        Return ind
    End Function
    ''' <summary>
    ''' When iVertex is out of range, it first looks for a node exactly at posMouse and sets iVertex
    ''' to -1 if there is none. On the chosen node it drags only the first oblicuo component whose
    ''' terminal here is within 20 pixels of the mouse but not on it. It then re-resolves iVertex
    ''' from posVertex.
    ''' </summary>
    Public Shared Sub moveVertex(ByVal panel1 As Panel, ByRef iVertex As Integer, ByVal posVertex As Point,
                                 ByVal posMouse As Point,
                                 ByRef vRLC() As C_RLC, ByVal vPt() As C_Pt)

        Dim i = iVertex
        If i < 0 OrElse i >= vPt.Length Then
            Dim j As Integer
            For j = 0 To vPt.Length - 1
                If vPt(j).pt.X = posMouse.X AndAlso
                    vPt(j).pt.Y = posMouse.Y Then
                    iVertex = j
                    i = iVertex
                    Exit For
                End If
            Next
            If j >= vPt.Length Then
                iVertex = -1
                Return
            End If
        End If
        For iRLC As Integer = 0 To vPt(i).vRLC.Length - 1
            If vPt(i).vRLC(iRLC).tipo <> enum_RLC.oblicuo Then Continue For
            ' An oblicuo is treated as two-terminal, so 1 - nodo is the terminal at the far end,
            ' which stays fixed as ptEnd.
            Dim nodo As Integer = vPt(i).iRLC(iRLC)
            Dim ptEnd As Point = Point.Add(vPt(i).vRLC(iRLC).ptLinea(1 - nodo), vPt(i).vRLC(iRLC).location)
            ptEnd = ptNearest2Grid(ptEnd)
            Dim ptIn As Point = Point.Add(vPt(i).vRLC(iRLC).ptLinea(nodo), vPt(i).vRLC(iRLC).location)
            ptIn = ptNearest2Grid(ptIn)
            Dim pos As New Point(posMouse)
            pos = ptNearest2Grid(pos)
            If ptIn.X = posMouse.X AndAlso
                ptIn.Y = posMouse.Y Then
                Continue For
            ElseIf vPt(i).vRLC(iRLC).tipo = enum_RLC.oblicuo AndAlso
                dist(ptIn, posMouse) <= 20 Then
                vPt(i).vRLC(iRLC).Nuevo2(posMouse, ptEnd)
                vPt(i).vRLC(iRLC).moveTo(posMouse, False, True)
                Exit For

            End If
        Next
        iVertex = getVertex(posVertex, posMouse, vRLC, vPt)
    End Sub

    Public Shared Function aStrPt(ByVal pt As Point) As String

        ' Uses en-US formatting, so the output is plain integers separated by a comma.
        Return pt.X.ToString(us) & "," & pt.Y.ToString(us)
    End Function

    Public Shared Function parsePt(e1 As String) As Point
        Dim pt As Point
        Dim v As String() = Split(e1, ",")
        ' The fixed en-US culture keeps "." as the decimal mark, so splitting on "," works on any
        ' machine culture. Fractional values are rounded to integers when they become Point
        ' coordinates.
        pt = New Point(Double.Parse(v(0), us), Double.Parse(v(1), us))
        Return pt
    End Function

    Public Shared Function dist(ByVal pA As Point, ByVal pB As Point) As Double
        Return Math.Sqrt(Math.Pow(pB.X - pA.X, 2) + Math.Pow(pB.Y - pA.Y, 2))
    End Function

    ''' <summary>
    ''' Builds a rectangle with non-negative size from two opposite corners in any order. (30,10)
    ''' and (10,40) give X=10, Y=10, width 20, height 30.
    ''' </summary>
    Public Shared Function normalizedRct(ByVal p1 As Point, ByVal p2 As Point) As Rectangle
        Dim r As New Rectangle
        If (p1.X < p2.X) Then
            r.X = p1.X
            r.Width = p2.X - p1.X
        Else
            r.X = p2.X
            r.Width = p1.X - p2.X
        End If

        If (p1.Y < p2.Y) Then
            r.Y = p1.Y
            r.Height = p2.Y - p1.Y
        Else
            r.Y = p2.Y
            r.Height = p1.Y - p2.Y
        End If

        Return r
    End Function

    ''' <summary>
    ''' Assigns volts to node index and then to every unassigned node reachable from it through
    ''' connector or oblicuo components, recursing with bFirstElem False. It needs NdOpuestos to
    ''' have been built by recrearC_Pt for this same Nd array, and every unvisited node must still
    ''' hold voltsInit. nEqs is passed through unchanged.
    ''' </summary>
    Public Shared Sub set2ConectedV(ByRef nEqs As Integer, ByVal volts As Double,
                                    ByVal index As Integer, ByRef Nd() As C_Pt, Optional bFirstElem As Boolean = True)

        ' Static, so one list is shared by the whole recursion. A top-level call restarts it with
        ' its own index, and each recursive call appends the node it visits.
        Static v As Integer() = New Integer() {}
        If bFirstElem Then
            v = New Integer() {index}
        Else
            ReDim Preserve v(v.Length)
            v(v.Length - 1) = index
        End If

        Nd(index).volts = volts
        ' A voltage equal to voltsSrc marks the node as a source; 0 marks it as ground.
        If volts = Nd(index).voltsSrc Then
            'Voltaje de la fuente o interruptor
            Nd(index).tipo = enum_RLC.source
        ElseIf volts = 0 Then
            Nd(index).tipo = enum_RLC.ground
            'Conexión a masa
        End If

        For n = 0 To Nd.Length - 1
            If n = index Then Continue For
            If Nd(n).volts <> C_Pt.voltsInit Then Continue For
            For p = 0 To Nd(n).vRLC.Length - 1
                Select Case Nd(n).vRLC(p).tipo
                    Case enum_RLC.connector, enum_RLC.oblicuo
                        ' Decodes the opposite-terminal code: 3002 means node 3, slot 2. Only the
                        ' node part is used to test for a direct wire back to index.
                        Dim nd1 As Integer = NdOpuestos(n)(p) Mod 1000
                        Dim n2 As Integer = Math.Floor(NdOpuestos(n)(p) / 1000)
                        If n2 = index Then
                            If Nd(n).volts = voltsInit Then
                                ' Recursion gives the transitive closure. Nodes assigned inside it
                                ' no longer hold voltsInit, so the outer loop skips them
                                ' afterwards.
                                set2ConectedV(nEqs, volts, n, Nd, False)
                                Exit For
                            End If
                        End If
                    Case enum_RLC.R, enum_RLC.L, enum_RLC.C
                        Dim iEnc = Array.IndexOf(v, n)
                        If iEnc = -1 Then

                        End If
                End Select
            Next
        Next
        ' Only the outermost call publishes the group. Every node in it gets the same array of
        ' member indexes.
        If bFirstElem Then
            Nd(index).vNdWires = v
            For n = 1 To v.Length - 1
                Nd(v(n)).vNdWires = v
            Next
        End If

    End Sub


    ''' <summary>
    ''' Each has four elements, indexes 0 to 3.
    ''' </summary>
    Public Shared iPtRLCsrc(3) As Integer
    Public Shared iPtRLCload(3) As Integer
    ''' <summary>
    ''' For each node and attachment slot, holds the opposite terminal of the same component,
    ''' encoded as node * 1000 + slot. This assumes fewer than 1000 attachments per node.
    ''' </summary>
    Public Shared NdOpuestos()() As Integer = New Integer()() {}
    ''' <summary>
    ''' Rebuilds the current circuit's nodes from scratch. It snaps each component terminal, merges
    ''' terminals at the same position into one node, records the node of each terminal in the
    ''' component's iNode, and pairs opposite terminals in NdOpuestos. Results are written back only
    ''' if no exception occurs.
    ''' </summary>
    Public Shared Sub recrearC_Pt()
        Dim npt As Integer
        Dim ivPt As Integer
        Dim vRLC() As C_RLC = Nothing
        Dim vPt() As C_Pt = Nothing
        Dim vPtNew() As C_Pt = New C_Pt() {}
        Dim indNodo() As Integer = New Integer() {}
        Try
            vRLC = Windipoles.vRLC(Windipoles.curCirc)
            vPt = Windipoles.vPt(Windipoles.curCirc)
            Windipoles.bCurUnnconnected = False
            Dim bPtChanged As Boolean = False

            NdOpuestos = New Integer()() {}
            Dim sNuevosNodosRLC() As String = New String() {}
            Dim indiceNodo As Integer = 0
            For iRLC As Integer = 0 To vRLC.Length - 1
                ' Terminal count by type: 4 for s2p, transformer and link, 6 and 8 for the s3p and
                ' s4p variants, 1 for ground and source, 2 otherwise. Empty and text entries get
                ' no node.
                Select Case vRLC(iRLC).tipo
                    Case enum_RLC.empty, enum_RLC.text
                        Continue For
                    Case enum_RLC.s2p
                        Select Case vRLC(iRLC).tipo2
                            Case enum_RLC.s2p
                                npt = 4
                            Case enum_RLC.transformer
                                npt = 4
                            Case enum_RLC.s3p
                                npt = 6
                            Case enum_RLC.s4p
                                npt = 8
                        End Select
                    Case enum_RLC.link
                        npt = 4
                    Case enum_RLC.transformer
                        npt = 4
                    Case enum_RLC.ground, enum_RLC.source
                        npt = 1
                    Case Else
                        npt = 2
                End Select

                Dim indiceRLC(npt - 1) As Integer
                Dim indNodoRLC(npt - 1) As Integer

                ' ReDim without Preserve clears the previous node indexes before they are
                ' refilled.
                ReDim vRLC(iRLC).iNode(npt - 1)

                For iNodeRLC = 0 To npt - 1
                    Dim ptAdd As Point = Point.Add(vRLC(iRLC).location, vRLC(iRLC).ptLinea(iNodeRLC))
                    ptAdd = ptNearest2Grid(ptAdd)

                    For ivPt = 0 To vPtNew.Length - 1
                        If ptAdd.X = vPtNew(ivPt).pt.X AndAlso
                            ptAdd.Y = vPtNew(ivPt).pt.Y Then
                            Exit For
                        End If
                    Next
                    ' A terminal that snaps to a negative coordinate abandons the rest of this
                    ' component. Terminals already attached stay attached, but none of its pairs
                    ' are recorded.
                    If ptAdd.X < 0 OrElse ptAdd.Y < 0 Then
                        GoTo seguir1
                    End If
                    ReDim Preserve indNodo(indNodo.Length)
                    indNodo(indNodo.Length - 1) = ivPt
                    ' Nodes are appended in the order terminals are first met, so a new node's
                    ' index is always the current array length.
                    If ivPt >= vPtNew.Length Then
                        ReDim Preserve vPtNew(ivPt)
                        vPtNew(ivPt) = New C_Pt(ptAdd)
                        If vPt Is Nothing OrElse ivPt >= vPt.Length Then
                            bPtChanged = True
                        ElseIf vPtNew(ivPt).pt.X <> vPt(ivPt).pt.X OrElse
                            vPtNew(ivPt).pt.Y <> vPt(ivPt).pt.Y Then
                            bPtChanged = True
                        End If
                    End If
                    Dim nDis As Integer = vPtNew(ivPt).vRLC.Length
                    ReDim Preserve vPtNew(ivPt).vRLC(nDis)
                    ReDim Preserve vPtNew(ivPt).iRLC(nDis)
                    vPtNew(ivPt).vRLC(nDis) = vRLC(iRLC)
                    vPtNew(ivPt).iRLC(nDis) = iNodeRLC

                    ' NdOpuestos grows one row per new node, starting as an empty row, then widens
                    ' to cover slot nDis.
                    If ivPt >= NdOpuestos.GetLength(0) Then
                        ReDim Preserve NdOpuestos(ivPt)
                        ReDim Preserve NdOpuestos(ivPt)(-1)
                    End If
                    If nDis >= NdOpuestos(ivPt).Length Then
                        ReDim Preserve NdOpuestos(ivPt)(nDis)
                    End If

                    ' Example: a component whose terminal lands on node 3 as that node's third
                    ' attachment gets 3002.
                    indiceRLC(iNodeRLC) = ivPt * 1000 + nDis
                    vRLC(iRLC).iNode(iNodeRLC) = ivPt
                Next

                ' Two-terminal parts pair terminal 0 with 1. Single-terminal ground and source get
                ' no pairing, so their NdOpuestos entry keeps the default 0.
                If npt = 2 Then
                    ivPt = Math.Floor(indiceRLC(0) / 1000)
                    Dim in2 As Integer = indiceRLC(0) Mod 1000
                    NdOpuestos(ivPt)(in2) = indiceRLC(1)
                    ivPt = Math.Floor(indiceRLC(1) / 1000)
                    in2 = indiceRLC(1) Mod 1000
                    NdOpuestos(ivPt)(in2) = indiceRLC(0)
                ElseIf npt >= 4 Then
                    ivPt = Math.Floor(indiceRLC(0) / 1000)
                    Dim iPtToOpos As Integer = indiceRLC(0) Mod 1000
                    NdOpuestos(ivPt)(iPtToOpos) = indiceRLC(2)
                    ivPt = Math.Floor(indiceRLC(2) / 1000)
                    iPtToOpos = indiceRLC(2) Mod 1000
                    NdOpuestos(ivPt)(iPtToOpos) = indiceRLC(0)
                    ivPt = Math.Floor(indiceRLC(1) / 1000)
                    iPtToOpos = indiceRLC(1) Mod 1000
                    NdOpuestos(ivPt)(iPtToOpos) = indiceRLC(3)
                    ivPt = Math.Floor(indiceRLC(3) / 1000)
                    iPtToOpos = indiceRLC(3) Mod 1000
                    NdOpuestos(ivPt)(iPtToOpos) = indiceRLC(1)
                    If npt >= 6 Then
                        ivPt = Math.Floor(indiceRLC(4) / 1000)
                        iPtToOpos = indiceRLC(4) Mod 1000
                        NdOpuestos(ivPt)(iPtToOpos) = indiceRLC(5)
                        ivPt = Math.Floor(indiceRLC(5) / 1000)
                        iPtToOpos = indiceRLC(5) Mod 1000
                        NdOpuestos(ivPt)(iPtToOpos) = indiceRLC(4)
                        If npt >= 8 Then
                            ivPt = Math.Floor(indiceRLC(6) / 1000)
                            iPtToOpos = indiceRLC(6) Mod 1000
                            NdOpuestos(ivPt)(iPtToOpos) = indiceRLC(7)
                            ivPt = Math.Floor(indiceRLC(7) / 1000)
                            iPtToOpos = indiceRLC(7) Mod 1000
                            NdOpuestos(ivPt)(iPtToOpos) = indiceRLC(6)
                        End If
                    End If
                End If
                ' Jumps over the label, so only the negative-coordinate exit reaches seguir1.
                Continue For
seguir1:
            Next
            Windipoles.vRLC(Windipoles.curCirc) = vRLC
            ' The new array replaces the circuit's nodes, so any selection or voltage held by the
            ' old C_Pt objects is not carried over.
            Windipoles.vPt(Windipoles.curCirc) = vPtNew

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        Finally
        End Try

    End Sub

End Class

End Namespace
