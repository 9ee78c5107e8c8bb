Imports System.Math
Imports System.Threading
Imports System.ComponentModel
Imports System.Numerics

Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Globalization

Namespace WinDipoles
Partial Public Class Windipoles
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    ''' <summary>
    ''' With useUserOverride False, en-US formatting ignores the user's regional settings, so
    ''' numbers always use a dot as the decimal separator.
    ''' </summary>
    Dim us As New CultureInfo("en-US", False)

    ' WinDipoles variables ------------------------
    Dim fileName(0) As String

    Private strPrint As String = ""

    Dim fTip As New System.Drawing.Font("Arial", 11)

    Dim oldCircuit(0) As String

    Public timerAcum As Integer = 0

    Private recentFiles() As String = {} ' Informacion historial y recents files
    Private iMenu As Integer = 0 ' Informacion historial y recents files

    Public iHist As Integer = -1
    Dim curID As Long = -1
    Dim bTimer1_GuardaEstado As Boolean = False

    Private tiposLCreson() As String = {"LC series", "LC series Gnd", "LC parallel", "LC parallel Gnd"}

    ''' <summary>
    ''' Shared fields are common to every Windipoles instance.
    ''' </summary>
    Public Shared scroll As Point = New Point(0, 0)
    ''' <summary>
    ''' An upper bound of -1 makes these arrays empty. They hold no circuits until they are resized.
    ''' </summary>
    Public Shared vPt(-1)() As C_Pt, vRLC(-1)() As C_RLC, vExtras(-1) As C_extrasCircuito
    Public Shared vSrc(-1)() As Integer, vLoad(-1)() As Integer ' 6 fuentes x 2 elementos ( ini + fin ). LOADs pueden estar desconectadas. Son puertos.

    Public Shared curCirc As Integer = 0
    Public Shared oA(-1) As C_Analyse

    ' ln Cambiada a 60 muy pocos circuitos produces NaN, E.G. Balun2Stubs
    Public Shared ln As Integer = 60
    Public Shared state(0) As C_Estado ' WinDipoles storage for undo/redo

    Public Shared vLB1(0) As ToolStripComboBox
    Public Shared bPintaNodos As Boolean = True

    Public Shared bAnalyseError(0) As Boolean ' Lo usa Class_Spar_SubCircuit
    Public Shared iOverlap(0)() As Integer ' 0 no overlapped, 1 Overlapped
    Public Shared CurCircG As Integer = -1 ' Hack para info en class_pt
    Public Shared bInit As Boolean = False
    Public Shared vFr(-1)() As C_Resonance_Panel, vLb(-1)() As C_Label
    Public Shared vExtrasOrig(0) As C_extrasCircuito

    Public Shared iWheelA(0), iWheelB(0) As Integer

    Public Shared dlgMatch As New dlg_Match
    Public Shared bDspZin As Boolean = True, bDspZout As Boolean = True, bDspPhase As Boolean = False
    Public Shared vMrk2(0)() As C_Marker2

    Public Shared ptFr() As Double = {}
    Public Shared ptZout() As PointF = {}, ptZin() As PointF = {}, ptRL() As PointF = {}
    Public Shared ptG() As PointF = {}, ptPh() As PointF = {}

    Public Shared vFr2(4)() As Integer

    Public Shared bgTipTool As Color = Color.Black ' Remember color tooltip
    Public Shared foreClrTip As Color = Color.Black

    Public Shared pnlMrk(0) As Panel
    Public Shared pnlMrkB(0) As Panel
    Public Shared overlappingclrs() As Color =
    {Color.Blue, Color.Green, Color.Navy, Color.Yellow, Color.Brown, Color.Violet}

    Public Shared bCurUnnconnected As Boolean = False

    ' Set defaults for Gain. New circuit should be same as default
    Public Shared mxdB As Double = 10, mndB As Double = -120 ' 17/11/13 mxdb old =0, mindb del gain.

    Public Shared nOrientationRLC As Integer = 0

    Public Shared grfTime As Integer = 700

    Public Shared id_s2ptransf_x_neqs() As Integer = {} ' Debe estar en Ond2pTransf.vb, pero como no acumula cosillas
    Private Shared vBLSelIndex() As Integer = {}

    Public Shared rutaExe() As String = {}
    Public Shared bShowResLabelsNodes As Boolean = False

    Public Shared bDoDsp As Boolean = True

    Public Sub New()
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' DoubleBuffer only works together with UserPaint and AllPaintingInWmPaint. With all three
        ' set, the form draws into an off-screen buffer and skips the separate background erase,
        ' which removes flicker.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        ' UpdateStyles makes the style bits set above take effect.
        Me.UpdateStyles()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is disposed even if disposing the components
        ' throws.
        Try
            ' disposing is False when called from the finalizer, so the contained components are
            ' released only on an explicit Dispose.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

End Namespace
