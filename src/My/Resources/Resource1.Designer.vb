Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class Resource1
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WinDipoles.Resource1", GetType(Resource1).Assembly)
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
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property About_Ralraren() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("About_Ralraren", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property capacitor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("capacitor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property capacitor1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("capacitor1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property capacitorV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("capacitorV", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property capacitorV1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("capacitorV1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ground() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ground", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property groundH() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("groundH", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property groundInv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("groundInv", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property groundInvRed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("groundInvRed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property groundRed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("groundRed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property groundRedH() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("groundRedH", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property inductor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inductor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property inductor1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inductor1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property inductorV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inductorV", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property inductorV1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inductorV1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property L() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("L", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend Shared ReadOnly Property link() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("link", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property linkInv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("linkInv", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property linkInvRed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("linkInvRed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property linkRed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("linkRed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Lv() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Lv", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend Shared ReadOnly Property moreLess() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("moreLess", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property moreLess1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("moreLess1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property moreLessV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("moreLessV", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property moreLessV1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("moreLessV1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property pru() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("pru", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property r() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("r", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend Shared ReadOnly Property rejilla() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rejilla", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property resistor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("resistor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property resistor1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("resistor1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property resistorV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("resistorV", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property resistorV1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("resistorV1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Rv() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Rv", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend Shared ReadOnly Property S2P() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("S2P", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend Shared ReadOnly Property s2p1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("s2p1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property s2pRed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("s2pRed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property s3p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("s3p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property s3pRed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("s3pRed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property s4p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("s4p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property s4pRed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("s4pRed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property source() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("source", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property sourceV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sourceV", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property sourceVred() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sourceVred", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property transformer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("transformer", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property transformer___copia() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("transformer___copia", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Transformer1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Transformer1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend Shared ReadOnly Property transformer2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("transformer2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property transformerRed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("transformerRed", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
