Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The strings the converter shows, from My/Resources.resx.</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuaroLia.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        ''' <summary>Subitem text of an alignment whose style is not in the rules.</summary>
        Friend ReadOnly Property StyleNotFound() As String
            Get
                Return ResourceManager.GetString("StyleNotFound", resourceCulture)
            End Get
        End Property

        ''' <summary>Status bar text while a conversion runs.</summary>
        Friend ReadOnly Property ProcessingStatus() As String
            Get
                Return ResourceManager.GetString("ProcessingStatus", resourceCulture)
            End Get
        End Property

        ''' <summary>Subitem text of a component whose end condition has no target in the rules.</summary>
        Friend ReadOnly Property EndConditionNotDefined() As String
            Get
                Return ResourceManager.GetString("EndConditionNotDefined", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
