Partial Public Class Page
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As System.Windows.Controls.Grid
    Friend WithEvents myStoryboard As System.Windows.Media.Animation.Storyboard
    Friend WithEvents popup1 As System.Windows.Controls.Primitives.Popup
    Friend WithEvents ulcontrol1 As SilverlightApplication10.ULControl
    Friend WithEvents popup2 As System.Windows.Controls.Primitives.Popup
    Friend WithEvents mcontrol1 As SilverlightApplication10.MControl
    Friend WithEvents bb As System.Windows.Controls.Button

    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        System.Windows.Application.LoadComponent(Me, New System.Uri("/SilverlightApplication10;component/Page.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), System.Windows.Controls.Grid)
        Me.myStoryboard = CType(Me.FindName("myStoryboard"), System.Windows.Media.Animation.Storyboard)
        Me.popup1 = CType(Me.FindName("popup1"), System.Windows.Controls.Primitives.Popup)
        Me.ulcontrol1 = CType(Me.FindName("ulcontrol1"), SilverlightApplication10.ULControl)
        Me.popup2 = CType(Me.FindName("popup2"), System.Windows.Controls.Primitives.Popup)
        Me.mcontrol1 = CType(Me.FindName("mcontrol1"), SilverlightApplication10.MControl)
        Me.bb = CType(Me.FindName("bb"), System.Windows.Controls.Button)
    End Sub
End Class
