Option Strict On
Option Explicit On

Imports System

Namespace BitOnLayer.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Public Class BitOnLayerResource
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CSVToPCDConverter_NS.BitOnLayerResource", GetType(BitOnLayerResource).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public Shared ReadOnly Property Bit0() As String
            Get
                Return ResourceManager.GetString("Bit0", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit1() As String
            Get
                Return ResourceManager.GetString("Bit1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit10() As String
            Get
                Return ResourceManager.GetString("Bit10", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit11() As String
            Get
                Return ResourceManager.GetString("Bit11", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit12() As String
            Get
                Return ResourceManager.GetString("Bit12", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit13() As String
            Get
                Return ResourceManager.GetString("Bit13", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit14() As String
            Get
                Return ResourceManager.GetString("Bit14", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit15() As String
            Get
                Return ResourceManager.GetString("Bit15", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit16() As String
            Get
                Return ResourceManager.GetString("Bit16", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit17() As String
            Get
                Return ResourceManager.GetString("Bit17", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit18() As String
            Get
                Return ResourceManager.GetString("Bit18", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit19() As String
            Get
                Return ResourceManager.GetString("Bit19", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit2() As String
            Get
                Return ResourceManager.GetString("Bit2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit20() As String
            Get
                Return ResourceManager.GetString("Bit20", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit21() As String
            Get
                Return ResourceManager.GetString("Bit21", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit22() As String
            Get
                Return ResourceManager.GetString("Bit22", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit3() As String
            Get
                Return ResourceManager.GetString("Bit3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit4() As String
            Get
                Return ResourceManager.GetString("Bit4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit5() As String
            Get
                Return ResourceManager.GetString("Bit5", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit6() As String
            Get
                Return ResourceManager.GetString("Bit6", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit7() As String
            Get
                Return ResourceManager.GetString("Bit7", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit8() As String
            Get
                Return ResourceManager.GetString("Bit8", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Bit9() As String
            Get
                Return ResourceManager.GetString("Bit9", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property BitsHide() As String
            Get
                Return ResourceManager.GetString("BitsHide", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property BitsShow() As String
            Get
                Return ResourceManager.GetString("BitsShow", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property BoolValueFalse() As String
            Get
                Return ResourceManager.GetString("BoolValueFalse", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property BoolValueTrue() As String
            Get
                Return ResourceManager.GetString("BoolValueTrue", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExpanderHeaderAktiverFilter() As String
            Get
                Return ResourceManager.GetString("ExpanderHeaderAktiverFilter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExpanderHeaderFilterDefinition() As String
            Get
                Return ResourceManager.GetString("ExpanderHeaderFilterDefinition", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExpanderHeaderFilterFolder() As String
            Get
                Return ResourceManager.GetString("ExpanderHeaderFilterFolder", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Expression() As String
            Get
                Return ResourceManager.GetString("Expression", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property WertBits17Bis21() As String
            Get
                Return ResourceManager.GetString("WertBits17Bis21", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property WertBits4Bis6() As String
            Get
                Return ResourceManager.GetString("WertBits4Bis6", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
