' Holds the settings of a circuit view (Q, frequency sweep, axis ranges, impedance-match point and
' display flags) and turns them into text and back. aStr writes one value per line in a fixed
' order, and Parse reads that same order into a new instance, starting from the constructor
' defaults. Window layout values are written from wd but read back into this class's own fields.
Imports WinDipoles.Windipoles
Imports System.Globalization
Imports System.Drawing.Design
Imports WinDipoles




Namespace WinDipoles
Public Class C_extrasCircuito
    Public Q As Double
    Public StartFr As Double
    Public StopFr As Double
    Public MatchFr As Double
    Public ReMatch As Double
    Public ImMatch As Double
    Public yAuto As Double
    Public xAxis As Double
    Public yAxis As Double
    Public yi As Double
    Public yf As Double
    Public bBlocked As Boolean
    Public Orientacion As Orientation
    Public splitterDist(1) As Integer
    Public bMatch As Boolean
    Public bFreeze As Boolean
    Public bLog As Boolean
    Public yiB As Double
    Public yfB As Double
    Public windowstate As FormWindowState

    ''' <summary>
    ''' Every number is formatted and parsed with en-US, so the decimal separator is always '.' and
    ''' the text reads the same whatever the machine's culture.
    ''' </summary>
    Private Shared us As New CultureInfo("en-US", False)


    Public Sub New()
        Q = 200
        StartFr = 100000
        StopFr = 30000000
        yAuto = 0
        xAxis = 1
        yAxis = 1
        yi = 10
        yf = -90
        yiB = 200
        yfB = 0
        bBlocked = False
        MatchFr = 0
        ReMatch = 0
        ImMatch = 0
        bMatch = False
        bFreeze = True
    End Sub


    ''' <summary>
    ''' The array position is the line number, and Parse depends on this exact order. Booleans are
    ''' written as "True" or "False", which Boolean.Parse accepts.
    ''' </summary>
    Public Function aStr() As String
        Dim [aS](22) As String
        [aS](0) = Q.ToString(us)
        [aS](1) = StartFr.ToString(us)
        [aS](2) = StopFr.ToString(us)
        [aS](3) = yAuto.ToString(us)
        [aS](4) = xAxis.ToString(us)
        [aS](5) = yAxis.ToString(us)
        [aS](6) = yi.ToString(us)
        [aS](7) = yf.ToString(us)
        [aS](8) = bBlocked.ToString
        ' Orientation, window state, splitter distances and size are read from wd as it is now,
        ' not from the Orientacion, windowstate or splitterDist fields.
        [aS](9) = CInt(wd.SplitContainer2.Orientation).ToString
        [aS](10) = CInt(wd.WindowState).ToString
        [aS](11) = wd.SplitContainer1.SplitterDistance.ToString(us)
        [aS](12) = wd.SplitContainer2.SplitterDistance.ToString(us)
        [aS](13) = yiB.ToString(us)
        [aS](14) = yfB.ToString(us)

        [aS](15) = wd.Width.ToString(us)
        [aS](16) = wd.Height.ToString(us)

        [aS](17) = MatchFr.ToString(us)
        [aS](18) = ReMatch.ToString(us)
        [aS](19) = ImMatch.ToString(us)
        [aS](20) = bMatch.ToString
        [aS](21) = bFreeze.ToString
        [aS](22) = bLog.ToString


        Return Join([aS], vbNewLine)
    End Function

    Public Shared Function Parse(e1 As String) As C_extrasCircuito
        Dim p As New C_extrasCircuito

        Dim s() = Split(e1, vbNewLine)
        p.Q = Double.Parse(s(0), us)
        p.StartFr = Double.Parse(s(1), us)
        p.StopFr = Double.Parse(s(2), us)
        p.yAuto = Double.Parse(s(3), us)
        p.xAxis = Double.Parse(s(4), us)
        p.yAxis = Double.Parse(s(5), us)
        p.yi = Double.Parse(s(6), us)
        p.yf = Double.Parse(s(7), us)

        p.bBlocked = Boolean.Parse(s(8))

        ' Only an unreadable orientation falls back to Horizontal; a bad value in any other field
        ' throws.
        Try
            p.Orientacion = Integer.Parse(s(9))
        Catch ex As Exception
            p.Orientacion = Orientation.Horizontal
        End Try

        p.windowstate = CInt(Integer.Parse(s(10)))
        ' Parsed as Double, then CInt rounds to the nearest integer, so "120.6" gives 121.
        p.splitterDist(0) = CInt(Double.Parse(s(11), us))
        p.splitterDist(1) = CInt(Double.Parse(s(12), us))
        p.yiB = Double.Parse(s(13), us)
        p.yfB = Double.Parse(s(14), us)

        ' With fewer than 22 lines, the match fields keep their constructor defaults. bLog is read
        ' only when a 23rd line exists.
        If s.Length >= 22 Then
            p.MatchFr = Double.Parse(s(17), us)
            p.ReMatch = Double.Parse(s(18), us)
            p.ImMatch = Double.Parse(s(19), us)
            p.bMatch = Boolean.Parse(s(20))
            p.bFreeze = Boolean.Parse(s(21))
            If s.Length >= 23 Then
                p.bLog = Boolean.Parse(s(22))
            End If
        End If
        Return p
    End Function

End Class
End Namespace
