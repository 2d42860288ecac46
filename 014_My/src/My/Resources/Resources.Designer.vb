Option Strict On
Option Explicit On

Namespace My.Resources
	
	<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
	 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
	Friend Module Resources
		
		Private resourceMan As Global.System.Resources.ResourceManager
		
		Private resourceCulture As Global.System.Globalization.CultureInfo
		
		'<summary>
		'  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
		'</summary>
		<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
		Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
			Get
				If Object.ReferenceEquals(resourceMan, Nothing) Then
					Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ValnoLin.Resources", GetType(Resources).Assembly)
					resourceMan = temp
				End If
				Return resourceMan
			End Get
		End Property
		
		'<summary>
		'  Esegue l'override della proprietà CurrentUICulture del thread corrente per tutte le
		'  le ricerche di risorse eseguite utilizzando questa classe di risorse fortemente tipizzata.
		'</summary>
		<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
		Friend Property Culture() As Global.System.Globalization.CultureInfo
			Get
				Return resourceCulture
			End Get
			Set
				resourceCulture = value
			End Set
		End Property
		
		Friend ReadOnly Property arrowdown() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("arrowdown", resourceCulture)
				Return CType(obj,System.Drawing.Bitmap)
			End Get
		End Property
		
		Friend ReadOnly Property arrowsdown() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("arrowsdown", resourceCulture)
				Return CType(obj,System.Drawing.Bitmap)
			End Get
		End Property
		
		Friend ReadOnly Property arrowsup() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("arrowsup", resourceCulture)
				Return CType(obj,System.Drawing.Bitmap)
			End Get
		End Property
		
		Friend ReadOnly Property arrowup() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("arrowup", resourceCulture)
				Return CType(obj,System.Drawing.Bitmap)
			End Get
		End Property
		
		Friend ReadOnly Property database() As System.Drawing.Icon
			Get
				Dim obj As Object = ResourceManager.GetObject("database", resourceCulture)
				Return CType(obj,System.Drawing.Icon)
			End Get
		End Property
		
		Friend ReadOnly Property gear_16() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("gear_16", resourceCulture)
				Return CType(obj,System.Drawing.Bitmap)
			End Get
		End Property
		
		Friend ReadOnly Property info() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("info", resourceCulture)
				Return CType(obj,System.Drawing.Bitmap)
			End Get
		End Property
		
		Friend ReadOnly Property rosso1() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("rosso1", resourceCulture)
				Return CType(obj,System.Drawing.Bitmap)
			End Get
		End Property
	End Module
End Namespace
