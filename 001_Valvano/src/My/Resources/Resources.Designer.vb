Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Valvano.Resources", GetType(Resources).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _109_AllAnnotations_Error_32x32_72() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_109_AllAnnotations_Error_32x32_72", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _109_AllAnnotations_Help_32x32_72() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_109_AllAnnotations_Help_32x32_72", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _109_AllAnnotations_Info_32x32_72() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_109_AllAnnotations_Info_32x32_72", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _109_AllAnnotations_Warning_32x32_72() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_109_AllAnnotations_Warning_32x32_72", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bmpAbout() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bmpAbout", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bmpSplash() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bmpSplash", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola0", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola105() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola105", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola120() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola120", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola135() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola135", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola150() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola150", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola165() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola165", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola180() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola180", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola195() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola195", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola210() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola210", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola225() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola225", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola240() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola240", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola255() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola255", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Bussola270() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bussola270", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola285() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola285", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola30", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola300() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola300", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola315() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola315", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola330() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola330", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola345() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola345", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola60() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola60", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola75() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola75", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bussola90() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bussola90", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CantPlay() As String
            Get
                Return ResourceManager.GetString("CantPlay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cerca() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cerca", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property copy12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("copy12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CornicePulsanteGiu20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CornicePulsanteGiu20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CornicePulsanteSu20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CornicePulsanteSu20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Crosshair() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Crosshair", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ECLogo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ECLogo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property GoogleMapsApi() As String
            Get
                Return ResourceManager.GetString("GoogleMapsApi", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hammer_screwdriver() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hammer_screwdriver", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property icoCombo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icoCombo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property icoIntest() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icoIntest", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property icoLockDoc() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icoLockDoc", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property icoPallBlu() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("icoPallBlu", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Info() As String
            Get
                Return ResourceManager.GetString("Info", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Info_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Info_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property JWPlayerFlash() As String
            Get
                Return ResourceManager.GetString("JWPlayerFlash", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property JWPlayerHtml5() As String
            Get
                Return ResourceManager.GetString("JWPlayerHtml5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Licenza() As String
            Get
                Return ResourceManager.GetString("Licenza", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property LucchettoAperto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LucchettoAperto", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property LucchettoChiuso() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LucchettoChiuso", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Meno() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Meno", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Ombreggiamento() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Ombreggiamento", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Ombreggiamento_pianta() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Ombreggiamento_pianta", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Piu() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Piu", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strBindListErr01() As String
            Get
                Return ResourceManager.GetString("strBindListErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strBindListErr02() As String
            Get
                Return ResourceManager.GetString("strBindListErr02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strCfgDesc00() As String
            Get
                Return ResourceManager.GetString("strCfgDesc00", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strCfgDesc01() As String
            Get
                Return ResourceManager.GetString("strCfgDesc01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strDataErr01() As String
            Get
                Return ResourceManager.GetString("strDataErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strDataErr02() As String
            Get
                Return ResourceManager.GetString("strDataErr02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strDataErr03() As String
            Get
                Return ResourceManager.GetString("strDataErr03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strDataErr04() As String
            Get
                Return ResourceManager.GetString("strDataErr04", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcBaseErr01() As String
            Get
                Return ResourceManager.GetString("strEcBaseErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcBaseErr02() As String
            Get
                Return ResourceManager.GetString("strEcBaseErr02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcBaseErr03() As String
            Get
                Return ResourceManager.GetString("strEcBaseErr03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcBaseErr04() As String
            Get
                Return ResourceManager.GetString("strEcBaseErr04", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcBaseErr05() As String
            Get
                Return ResourceManager.GetString("strEcBaseErr05", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcBaseErr06() As String
            Get
                Return ResourceManager.GetString("strEcBaseErr06", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcBaseErr07() As String
            Get
                Return ResourceManager.GetString("strEcBaseErr07", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcBaseErr08() As String
            Get
                Return ResourceManager.GetString("strEcBaseErr08", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcCtlErr01() As String
            Get
                Return ResourceManager.GetString("strEcCtlErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strUecGridErr01() As String
            Get
                Return ResourceManager.GetString("strUecGridErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strUecGridErr02() As String
            Get
                Return ResourceManager.GetString("strUecGridErr02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcMsg01() As String
            Get
                Return ResourceManager.GetString("strEcMsg01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcMsg02() As String
            Get
                Return ResourceManager.GetString("strEcMsg02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcRtfErr01() As String
            Get
                Return ResourceManager.GetString("strEcRtfErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcRtfErr02() As String
            Get
                Return ResourceManager.GetString("strEcRtfErr02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcRtfErr03() As String
            Get
                Return ResourceManager.GetString("strEcRtfErr03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcRtfErr04() As String
            Get
                Return ResourceManager.GetString("strEcRtfErr04", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcRtfErr05() As String
            Get
                Return ResourceManager.GetString("strEcRtfErr05", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcRtfMsg01() As String
            Get
                Return ResourceManager.GetString("strEcRtfMsg01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcRtfMsg02() As String
            Get
                Return ResourceManager.GetString("strEcRtfMsg02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcRtfMsg03() As String
            Get
                Return ResourceManager.GetString("strEcRtfMsg03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcRtfMsg04() As String
            Get
                Return ResourceManager.GetString("strEcRtfMsg04", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcStudioMsg01() As String
            Get
                Return ResourceManager.GetString("strEcStudioMsg01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcStudioMsg02() As String
            Get
                Return ResourceManager.GetString("strEcStudioMsg02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcSystemErr01() As String
            Get
                Return ResourceManager.GetString("strEcSystemErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEcSystemErr02() As String
            Get
                Return ResourceManager.GetString("strEcSystemErr02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strError() As String
            Get
                Return ResourceManager.GetString("strError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strEst() As String
            Get
                Return ResourceManager.GetString("strEst", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strHelpErr01() As String
            Get
                Return ResourceManager.GetString("strHelpErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strHelpErr02() As String
            Get
                Return ResourceManager.GetString("strHelpErr02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strHelpWarning01() As String
            Get
                Return ResourceManager.GetString("strHelpWarning01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strInfoAgg() As String
            Get
                Return ResourceManager.GetString("strInfoAgg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError01() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError02() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError03() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError04() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError04", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError05() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError05", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError06() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError06", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError07() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError07", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError08() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError08", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError09() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError09", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError10() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError10", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError11() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError11", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError12() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError12", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strJWPlayerError13() As String
            Get
                Return ResourceManager.GetString("strJWPlayerError13", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strLavori() As String
            Get
                Return ResourceManager.GetString("strLavori", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strLink() As String
            Get
                Return ResourceManager.GetString("strLink", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMailToBody() As String
            Get
                Return ResourceManager.GetString("strMailToBody", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMailToSubject() As String
            Get
                Return ResourceManager.GetString("strMailToSubject", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMainVers() As String
            Get
                Return ResourceManager.GetString("strMainVers", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMapsErrorAuth() As String
            Get
                Return ResourceManager.GetString("strMapsErrorAuth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMapsErrorDownload() As String
            Get
                Return ResourceManager.GetString("strMapsErrorDownload", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMapsErrorGeocod() As String
            Get
                Return ResourceManager.GetString("strMapsErrorGeocod", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMsgAbort() As String
            Get
                Return ResourceManager.GetString("strMsgAbort", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMsgCancel() As String
            Get
                Return ResourceManager.GetString("strMsgCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMsgIgnore() As String
            Get
                Return ResourceManager.GetString("strMsgIgnore", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMsgNo() As String
            Get
                Return ResourceManager.GetString("strMsgNo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMsgOK() As String
            Get
                Return ResourceManager.GetString("strMsgOK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMsgRetry() As String
            Get
                Return ResourceManager.GetString("strMsgRetry", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strMsgYes() As String
            Get
                Return ResourceManager.GetString("strMsgYes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strNord() As String
            Get
                Return ResourceManager.GetString("strNord", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strOvest() As String
            Get
                Return ResourceManager.GetString("strOvest", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagAddress() As String
            Get
                Return ResourceManager.GetString("strPagAddress", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagDateLong() As String
            Get
                Return ResourceManager.GetString("strPagDateLong", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagDateShort() As String
            Get
                Return ResourceManager.GetString("strPagDateShort", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagEmpty() As String
            Get
                Return ResourceManager.GetString("strPagEmpty", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagFileName() As String
            Get
                Return ResourceManager.GetString("strPagFileName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagFilePath() As String
            Get
                Return ResourceManager.GetString("strPagFilePath", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagImage() As String
            Get
                Return ResourceManager.GetString("strPagImage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagName() As String
            Get
                Return ResourceManager.GetString("strPagName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagPage() As String
            Get
                Return ResourceManager.GetString("strPagPage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagPageOf() As String
            Get
                Return ResourceManager.GetString("strPagPageOf", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagPageOfTot() As String
            Get
                Return ResourceManager.GetString("strPagPageOfTot", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagTimeLong() As String
            Get
                Return ResourceManager.GetString("strPagTimeLong", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagTimeShort() As String
            Get
                Return ResourceManager.GetString("strPagTimeShort", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strPagTotal() As String
            Get
                Return ResourceManager.GetString("strPagTotal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strShadowErr01() As String
            Get
                Return ResourceManager.GetString("strShadowErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strShadowLat() As String
            Get
                Return ResourceManager.GetString("strShadowLat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strShadowTip01() As String
            Get
                Return ResourceManager.GetString("strShadowTip01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strShadowTip02() As String
            Get
                Return ResourceManager.GetString("strShadowTip02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strShadowTip03() As String
            Get
                Return ResourceManager.GetString("strShadowTip03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strShadowTip04() As String
            Get
                Return ResourceManager.GetString("strShadowTip04", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strSud() As String
            Get
                Return ResourceManager.GetString("strSud", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strUtenteEC() As String
            Get
                Return ResourceManager.GetString("strUtenteEC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill01Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill01Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill02Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill02Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill03Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill03Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill04Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill04Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill05Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill05Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill06Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill06Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill07Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill07Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill08Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill08Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill09Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill09Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill10Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill10Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill11Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill11Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill12Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill12Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill13Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill13Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill14Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill14Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill15Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill15Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill16Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill16Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill17Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill17Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill18Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill18Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill19Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill19Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill20Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill20Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill21Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill21Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill22Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill22Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill23Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill23Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill24Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill24Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill25Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill25Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill26Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill26Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill27Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill27Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill28Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill28Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strVideoPill29Desc() As String
            Get
                Return ResourceManager.GetString("strVideoPill29Desc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strYouTubePlayerError01() As String
            Get
                Return ResourceManager.GetString("strYouTubePlayerError01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strYouTubePlayerError06() As String
            Get
                Return ResourceManager.GetString("strYouTubePlayerError06", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strYouTubePlayerError07() As String
            Get
                Return ResourceManager.GetString("strYouTubePlayerError07", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strYouTubePlayerError08() As String
            Get
                Return ResourceManager.GetString("strYouTubePlayerError08", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strYouTubePlayerError09() As String
            Get
                Return ResourceManager.GetString("strYouTubePlayerError09", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strYouTubePlayerError10() As String
            Get
                Return ResourceManager.GetString("strYouTubePlayerError10", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strZipErr01() As String
            Get
                Return ResourceManager.GetString("strZipErr01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strZipErr02() As String
            Get
                Return ResourceManager.GetString("strZipErr02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strZipErr03() As String
            Get
                Return ResourceManager.GetString("strZipErr03", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strZipErr04() As String
            Get
                Return ResourceManager.GetString("strZipErr04", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strZipErr05() As String
            Get
                Return ResourceManager.GetString("strZipErr05", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strZipErr06() As String
            Get
                Return ResourceManager.GetString("strZipErr06", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strZipErr07() As String
            Get
                Return ResourceManager.GetString("strZipErr07", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property strZipErr08() As String
            Get
                Return ResourceManager.GetString("strZipErr08", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property uecText() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("uecText", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Versione() As String
            Get
                Return ResourceManager.GetString("Versione", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Web() As String
            Get
                Return ResourceManager.GetString("Web", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property YouTubePlayerHtml() As String
            Get
                Return ResourceManager.GetString("YouTubePlayerHtml", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
