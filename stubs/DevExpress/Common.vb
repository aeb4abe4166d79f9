' Stand-in for DevExpress WinForms (DevExpress.Data, DevExpress.Utils, DevExpress.XtraSplashScreen),
' a commercial library that no registry serves: only the types and members src/ uses, on Windows
' Forms' own controls.
Namespace Global.DevExpress.Data
    Public Enum UnboundColumnType
        Bound
        [String]
    End Enum

    Public Enum SummaryItemType
        Count
    End Enum
End Namespace

Namespace Global.DevExpress.Utils
    Public Enum FormatType
        None
        DateTime
    End Enum

    Public Class FormatInfo
        Public Property FormatType As FormatType
        Public Property FormatString As String
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
    End Class

    Public Class AppearanceObject
        Public Property BackColor As Color
        Public Property Font As Font
        Public ReadOnly Property Options As New AppearanceOptions
    End Class
End Namespace

Namespace Global.DevExpress.XtraSplashScreen
    Public Interface IOverlaySplashScreenHandle
    End Interface

    ''' <summary>
    ''' The overlay is a "Loading..." panel that covers the control, and its input, until it is
    ''' closed.
    ''' </summary>
    Public Class SplashScreenManager
        Private Class OverlayPanel
            Inherits Label
            Implements IOverlaySplashScreenHandle
        End Class

        Public Shared Function ShowOverlayForm(owner As Control) As IOverlaySplashScreenHandle
            Dim Overlay As New OverlayPanel()
            Overlay.Text = "Loading..."
            Overlay.TextAlign = ContentAlignment.MiddleCenter
            Overlay.BackColor = Color.Gainsboro
            Overlay.Dock = DockStyle.Fill
            owner.Controls.Add(Overlay)
            Overlay.BringToFront()
            Return Overlay
        End Function

        Public Shared Sub CloseOverlayForm(handle As IOverlaySplashScreenHandle)
            ' Disposing the panel takes it off its control.
            CType(handle, OverlayPanel).Dispose()
        End Sub
    End Class
End Namespace
