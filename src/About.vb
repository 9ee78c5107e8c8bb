' Supplies the About form's localized control settings and its runtime behaviour. A lazily built
' ResourceManager serves the static accessors, each reading one Label1, Label2 or LinkLabel1
' property from the class's resource set under the culture held in resourceCulture. The
' constructor builds the controls. On Load, the product version and the executable's last write
' date are appended to Label1's existing text. The link handlers pass a web or mailto target to
' the shell.
Namespace WinDipoles

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Partial Public Class About

        ''' <summary>
        ''' Stays Nothing until ResourceManager is first read, then holds the one instance every
        ''' accessor below goes through.
        ''' </summary>
        Private Shared resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Stays Nothing until Culture is set; ResourceManager then falls back to the current
        ''' thread's CurrentUICulture for each lookup.
        ''' </summary>
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' Builds the manager on first use only. With no lock, simultaneous first calls
                ' could each build one, and the last assignment is kept.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' The manager looks up resources by the base name given as the first argument,
                    ' in the assembly that contains About.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Windipoles.About", GetType(About).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                ' Returns Nothing unless a caller has set a culture, meaning the UI culture is
                ' used.
                Return resourceCulture
            End Get
            Set
                ' The change applies to every accessor below from their next call, since all of
                ' them pass resourceCulture.
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property Label1_Font() As System.Drawing.Font
            Get
                ' GetObject returns Nothing when the key is absent in both the chosen culture and
                ' its fallbacks.
                Dim obj As Object = ResourceManager.GetObject("Label1.Font", resourceCulture)
                ' A missing entry comes back as Nothing, but a stored object of another type makes
                ' CType throw InvalidCastException.
                Return CType(obj,System.Drawing.Font)
            End Get
        End Property

        Friend Shared ReadOnly Property Label1_ImeMode() As System.Windows.Forms.ImeMode
            Get
                Dim obj As Object = ResourceManager.GetObject("Label1.ImeMode", resourceCulture)
                Return CType(obj,System.Windows.Forms.ImeMode)
            End Get
        End Property

        Friend Shared ReadOnly Property Label1_Location() As System.Drawing.Point
            Get
                Dim obj As Object = ResourceManager.GetObject("Label1.Location", resourceCulture)
                Return CType(obj,System.Drawing.Point)
            End Get
        End Property

        Friend Shared ReadOnly Property Label1_Size() As System.Drawing.Size
            Get
                Dim obj As Object = ResourceManager.GetObject("Label1.Size", resourceCulture)
                Return CType(obj,System.Drawing.Size)
            End Get
        End Property

        ''' <summary>
        ''' For value-typed results, CType turns a missing entry into the type's default, so this
        ''' yields 0 when the key is absent.
        ''' </summary>
        Friend Shared ReadOnly Property Label1_TabIndex() As Integer
            Get
                Dim obj As Object = ResourceManager.GetObject("Label1.TabIndex", resourceCulture)
                Return CType(obj,Integer)
            End Get
        End Property

        Friend Shared ReadOnly Property Label1_Text() As String
            Get
                ' Strings use GetString, which throws if the stored object is not a String, rather
                ' than casting from GetObject.
                Return ResourceManager.GetString("Label1.Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Label1_TextAlign() As System.Drawing.ContentAlignment
            Get
                Dim obj As Object = ResourceManager.GetObject("Label1.TextAlign", resourceCulture)
                Return CType(obj,System.Drawing.ContentAlignment)
            End Get
        End Property

        ''' <summary>
        ''' An absent key makes this property return False, because Nothing converts to the Boolean
        ''' default.
        ''' </summary>
        Friend Shared ReadOnly Property Label2_AutoSize() As Boolean
            Get
                Dim obj As Object = ResourceManager.GetObject("Label2.AutoSize", resourceCulture)
                Return CType(obj,Boolean)
            End Get
        End Property

        Friend Shared ReadOnly Property Label2_Font() As System.Drawing.Font
            Get
                Dim obj As Object = ResourceManager.GetObject("Label2.Font", resourceCulture)
                Return CType(obj,System.Drawing.Font)
            End Get
        End Property

        Friend Shared ReadOnly Property Label2_Location() As System.Drawing.Point
            Get
                Dim obj As Object = ResourceManager.GetObject("Label2.Location", resourceCulture)
                Return CType(obj,System.Drawing.Point)
            End Get
        End Property

        Friend Shared ReadOnly Property Label2_Size() As System.Drawing.Size
            Get
                Dim obj As Object = ResourceManager.GetObject("Label2.Size", resourceCulture)
                Return CType(obj,System.Drawing.Size)
            End Get
        End Property

        Friend Shared ReadOnly Property Label2_TabIndex() As Integer
            Get
                Dim obj As Object = ResourceManager.GetObject("Label2.TabIndex", resourceCulture)
                Return CType(obj,Integer)
            End Get
        End Property

        Friend Shared ReadOnly Property Label2_Text() As String
            Get
                Return ResourceManager.GetString("Label2.Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LinkLabel1_Font() As System.Drawing.Font
            Get
                Dim obj As Object = ResourceManager.GetObject("LinkLabel1.Font", resourceCulture)
                Return CType(obj,System.Drawing.Font)
            End Get
        End Property

        Friend Shared ReadOnly Property LinkLabel1_ImeMode() As System.Windows.Forms.ImeMode
            Get
                Dim obj As Object = ResourceManager.GetObject("LinkLabel1.ImeMode", resourceCulture)
                Return CType(obj,System.Windows.Forms.ImeMode)
            End Get
        End Property

        ''' <summary>
        ''' LinkArea picks the part of LinkLabel1's text that acts as the clickable link.
        ''' </summary>
        Friend Shared ReadOnly Property LinkLabel1_LinkArea() As System.Windows.Forms.LinkArea
            Get
                Dim obj As Object = ResourceManager.GetObject("LinkLabel1.LinkArea", resourceCulture)
                Return CType(obj,System.Windows.Forms.LinkArea)
            End Get
        End Property

        Friend Shared ReadOnly Property LinkLabel1_Location() As System.Drawing.Point
            Get
                Dim obj As Object = ResourceManager.GetObject("LinkLabel1.Location", resourceCulture)
                Return CType(obj,System.Drawing.Point)
            End Get
        End Property

        Friend Shared ReadOnly Property LinkLabel1_Size() As System.Drawing.Size
            Get
                Dim obj As Object = ResourceManager.GetObject("LinkLabel1.Size", resourceCulture)
                Return CType(obj,System.Drawing.Size)
            End Get
        End Property

        Friend Shared ReadOnly Property LinkLabel1_TabIndex() As Integer
            Get
                Dim obj As Object = ResourceManager.GetObject("LinkLabel1.TabIndex", resourceCulture)
                Return CType(obj,Integer)
            End Get
        End Property

        Friend Shared ReadOnly Property LinkLabel1_Text() As String
            Get
                Return ResourceManager.GetString("LinkLabel1.Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LinkLabel1_TextAlign() As System.Drawing.ContentAlignment
            Get
                Dim obj As Object = ResourceManager.GetObject("LinkLabel1.TextAlign", resourceCulture)
                Return CType(obj,System.Drawing.ContentAlignment)
            End Get
        End Property

        ''' <summary>
        ''' InitializeComponent must run first, since Load and the click handlers use the controls
        ''' it creates.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Passes a web address to Process.Start, which hands it to the system's default handler
        ''' instead of running a program directly.
        ''' </summary>
        Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
            System.Diagnostics.Process.Start("http://www.vendor.example")
        End Sub


        ''' <summary>
        ''' Any exception in this block is discarded, so Label1 keeps whatever text had already been
        ''' appended when the failure happened.
        ''' </summary>
        Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                Dim v As String
                ' The leading space separates the version from Label1's existing text. It also
                ' makes v one character longer than the version string.
                v = " " + Application.ProductVersion
                ' With an empty ProductVersion, v is just " " with length 1, so the trimming step
                ' is skipped and only the space is appended.
                If Len(v) > 2 Then

                    If Strings.Right(v, 2) = ".0" Then
                        v = Mid(v, 1, Len(v) - 2)
                    End If
                End If

                Label1.Text += v
                ' The build date is read from the running executable's last write time, in UTC.
                ' Near midnight it can therefore differ from the local calendar date.
                Dim utcModTime As DateTime = System.IO.File.GetLastWriteTimeUtc(System.Windows.Forms.Application.ExecutablePath)
                ' Puts year, month and day on a new line with no zero padding, so month 3, day 5
                ' ends in "/3/5".
                Label1.Text += vbCrLf & String.Format("{0}/{1}/{2}", utcModTime.Year, utcModTime.Month, utcModTime.Day)

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Hands a mailto target to the shell, which opens a new message in the default mail
        ''' client.
        ''' </summary>
        Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
            System.Diagnostics.Process.Start("mailto:info@vendor.example")
        End Sub

        Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

        End Sub
    End Class
End Namespace
