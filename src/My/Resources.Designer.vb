Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The strings and colours of Resources.resx. Colours are kept as names and read with
    ''' ColorTranslator.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CabineTRACK.LabelPrinter.VELRIRA.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Separator() As String
            Get
                Return ResourceManager.GetString("Separator", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFound() As String
            Get
                Return ResourceManager.GetString("ExceptionFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Scanner() As String
            Get
                Return ResourceManager.GetString("Scanner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeviceConnected() As String
            Get
                Return ResourceManager.GetString("DeviceConnected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeviceDisconnected() As String
            Get
                Return ResourceManager.GetString("DeviceDisconnected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Grammar_Dash() As String
            Get
                Return ResourceManager.GetString("Grammar_Dash", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Log_CALVENEXItemPrefix() As String
            Get
                Return ResourceManager.GetString("Log_CALVENEXItemPrefix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Log_RSIItemPrefix() As String
            Get
                Return ResourceManager.GetString("Log_RSIItemPrefix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Log_QuantityPrefix() As String
            Get
                Return ResourceManager.GetString("Log_QuantityPrefix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Log_CALVENEXNumberPrefix() As String
            Get
                Return ResourceManager.GetString("Log_CALVENEXNumberPrefix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Log_UnknownBarcode() As String
            Get
                Return ResourceManager.GetString("Log_UnknownBarcode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Log_TagMismatch() As String
            Get
                Return ResourceManager.GetString("Log_TagMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Error_CantParseItemNumberAndQuantity() As String
            Get
                Return ResourceManager.GetString("Error_CantParseItemNumberAndQuantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Error_TagMismatch() As String
            Get
                Return ResourceManager.GetString("Error_TagMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Button_AllFields() As String
            Get
                Return ResourceManager.GetString("Button_AllFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Button_QuantityOnly() As String
            Get
                Return ResourceManager.GetString("Button_QuantityOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Status_PrintQuantity() As String
            Get
                Return ResourceManager.GetString("Status_PrintQuantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FriendlyMessageColor_Status_Good() As Global.System.Drawing.Color
            Get
                Return Global.System.Drawing.ColorTranslator.FromHtml(ResourceManager.GetString("FriendlyMessageColor_Status_Good", resourceCulture))
            End Get
        End Property

        Friend ReadOnly Property FriendlyMessageColor_Status_Bad() As Global.System.Drawing.Color
            Get
                Return Global.System.Drawing.ColorTranslator.FromHtml(ResourceManager.GetString("FriendlyMessageColor_Status_Bad", resourceCulture))
            End Get
        End Property

        Friend ReadOnly Property FriendlyMessageColor_Action_Good() As Global.System.Drawing.Color
            Get
                Return Global.System.Drawing.ColorTranslator.FromHtml(ResourceManager.GetString("FriendlyMessageColor_Action_Good", resourceCulture))
            End Get
        End Property

        Friend ReadOnly Property FriendlyMessageColor_Action_Bad() As Global.System.Drawing.Color
            Get
                Return Global.System.Drawing.ColorTranslator.FromHtml(ResourceManager.GetString("FriendlyMessageColor_Action_Bad", resourceCulture))
            End Get
        End Property

        ' A blank placeholder image.
        Friend ReadOnly Property checkmark16() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ' A blank placeholder image.
        Friend ReadOnly Property xNoCheckMark16() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(16, 16)
            End Get
        End Property
    End Module
End Namespace
