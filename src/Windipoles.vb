Imports System.Globalization
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports System.Runtime.InteropServices

Namespace WinDipoles
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Windipoles
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ShiftleftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    'componente X para cambio de lenguaje

    ''' <summary>
    ''' Shared fields start as Nothing until assigned. Any code reaching the form through wd before
    ''' that assignment gets a NullReferenceException.
    ''' </summary>
    Public Shared wd As Windipoles
    Public Shared cur_vRLC As C_RLC
    Public Shared posMouse As Point
    Public Shared incrMouse As Point
    ''' <summary>
    ''' A Shared WithEvents field has one copy for the whole class. Assigning a new panel moves
    ''' every Handles-bound handler to it and detaches them from the previous panel.
    ''' </summary>
    Friend Shared WithEvents panel1 As C_Panel
    Public Shared iMouse As Int32   'indicador de sobre cual red está el Mouse
    Public Shared locMouse As Point
    Public Shared lnLeftPt, lnrightPt As Point          'position del mouse relativo a Línea RLC
    Public Shared bShift As Boolean                     'SHIFT
    Public Shared bControl As Boolean                  'CONTROL
    Public Shared posVertex As Point                      'Vertices de red para generar Linea Oblicua
    Public Shared iVertex As Integer                   'indica el vertice en uso
    Dim curRctValue As Rectangle                    'Valor Res, ind, cap de elementos seleccionados
    Public Shared posMouseTimer As Point                          'para Mouse drag
    ''' <summary>
    ''' Inductance values are scaled by 1e-9, so a value of 100 becomes 1e-7 H, which is 100 nH.
    ''' Changing this constant rescales every inductor that goes through it.
    ''' </summary>
    Const multL As Double = 0.000000001      'Multiplicador de Inductancia
    ''' <summary>
    ''' Capacitance values are scaled by 1e-12, so 47 becomes 4.7e-11 F, which is 47 pF.
    ''' </summary>
    Const multC As Double = 0.000000000001    'Multiplicador de Capacitancia
    ''' <summary>
    ''' Like panel1, these are Shared WithEvents. Replacing the instance rewires their handlers, and
    ''' there is only one of each however many forms exist.
    ''' </summary>
    Friend Shared WithEvents panelA As C_PanelA                    'para Z IN, Z OUT
    Friend Shared WithEvents panelB As C_PanelB                    'para RL
    Public Shared grf As grafico
    Public Shared grfB As grafico
    ''' <summary>
    ''' Windows Forms controls may be touched only from the thread that created them. Any work on
    ''' this thread that changes a caption or other control has to go through Invoke or BeginInvoke.
    ''' </summary>
    Public Shared t As Thread                       'AsignaCaption
    ''' <summary>
    ''' These selection arrays are Shared, so one selection state is seen by all code in the
    ''' process, not per form instance.
    ''' </summary>
    Public Shared curSel() As C_RLC                 'para mantener la seleccion de RLCs
    Public Shared curFrSel() As C_Resonance_Panel  'para mantener la seleccion de Resonance frames
    Public Shared curLbSel() As C_Label
    Public Shared ultObj As Object
    Public Shared GainType As String
    Private dlgPrint As PrintDialog
    Private dlgPageSet As System.Windows.Forms.PageSetupDialog
    ''' <summary>
    ''' Each extreme is kept as a PointF pair of single-precision values rather than as one scalar.
    ''' </summary>
    Public Shared ZoutMx, ZoutMn, ZinMx, ZinMn, RLmx, RLmn, Gmx, Gmn, Phmx, Phmn As PointF
    Public Shared posTxtMrk As Point
    Public Shared bdspMrk As Boolean        'TRUE indica markers en pantalla
    Public Shared bDspMrkB As Boolean
    Public Shared selectedMrk As Integer    'indica el Marker seleccionado
    Public Shared selectedMrkB As Integer    'indica el Marker seleccionado Panel B
    Dim dlg_bessel1 As dlg_Bessel
    Dim dlg_butterw As dlg_design_Butterworth 'filter design
    Dim dlg_chebys1 As dlg_design_Chebyshev_1
    Dim dlg_cauer1 As dlg_design_Cauer

    Dim bvLB1EnUso As Boolean

    Dim rutaenCurso As String
    ''' <summary>
    ''' posMouseCopy and posMouseCtrlV are separate points. A paste placed by CTRL-V does not use
    ''' the point recorded by the right-click copy.
    ''' </summary>
    Public Shared posMouseCopy As Point         'punto del click derecho a copiar
    Public Shared posMouseCtrlV As Point       'punto para pegar R, L, o C con CTRL-V
    Public Shared tsDebug As TimeSpan
    Public Shared ns2p As Integer 'los puertos del S2p
    Public Shared LC_load As C_RLC  'para cargar valores de RLC en un archivo

    'para CtrlC con foco en textbox
    Const WM_KEYDOWN As Int32 = &H100
    Const WM_KEYUP As Int32 = &H101
    Const WM_CHAR As Int32 = &H102
    Const WM_SYSCHAR As Int32 = &H106
    ''' <summary>
    ''' The SYS variants arrive instead of the plain key messages when Alt is held or no window has
    ''' focus. Handling only WM_KEYDOWN misses those keystrokes.
    ''' </summary>
    Const WM_SYSKEYDOWN As Int32 = &H104
    Const WM_SYSKEYUP As Int32 = &H105
    ''' <summary>
    ''' WM_IME_CHAR lies well above the 0x100 to 0x106 keyboard block, so a PeekMessage range built
    ''' from WM_KEYDOWN to WM_SYSCHAR does not catch it. It needs its own check.
    ''' </summary>
    Const WM_IME_CHAR As Int32 = &H286

    'para manejar envio de mensajes de Drag
    Const WM_HSCROLL As Integer = &H114
    Const WM_VSCROLL As Integer = &H115

    ''' <summary>
    ''' PeekMessage fills the caller's Message through the ByRef In/Out parameter and returns False
    ''' when no message in the msgMin to msgMax range is waiting. Passing 0 for both bounds matches
    ''' every message. A remove value of 0 leaves the message in the queue, and 1 takes it out, so
    ''' it is never dispatched.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="PeekMessage", CharSet:=CharSet.Auto)> _
    Private Shared Function PeekMessage(<[In], Out> ByRef msg As Message, ByVal hwnd As IntPtr, ByVal msgMin As Integer, ByVal msgMax As Integer, ByVal remove As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Win32 lets only one window be locked at a time. A second lock request fails while any window
    ''' is locked, and a locked window stops repainting until it is unlocked.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="LockWindowUpdate")> _
    Private Shared Function LockWindowUpdate(ByVal hWnd As Integer) As Boolean
    End Function

End Class
End Namespace
