Option Strict On
Option Explicit On

Imports System

Namespace App.Commands
    
    '''<summary>
    '''  ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class ControllerIcons
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared m_culture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceLookup() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Brilenex.Controller.Pictures", GetType(ControllerIcons).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  厳密に型指定されたこのリソース クラスを使用して、すべての検索リソースに対し、
        '''  現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property ResourceCulture() As Global.System.Globalization.CultureInfo
            Get
                Return m_culture
            End Get
            Set
                m_culture = value
            End Set
        End Property
        
        '''<summary>
        '''  Brilenex に類似した型 System.Drawing.Icon のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property AppIcon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceLookup.GetObject("Brilenex", m_culture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Brilenex_Icon_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property AppIcon16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Brilenex_Icon_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Brilenex_save_file に類似した型 System.Drawing.Icon のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property SaveFileIcon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceLookup.GetObject("Brilenex_save_file", m_culture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
    End Class
End Namespace
