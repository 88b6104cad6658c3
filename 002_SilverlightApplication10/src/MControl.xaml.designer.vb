<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MControl
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents stackpanel_uc As System.Windows.Controls.StackPanel
    Friend WithEvents textblock_insert As System.Windows.Controls.TextBlock

    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        System.Windows.Application.LoadComponent(Me, New System.Uri("/SilverlightApplication10;component/MControl.xaml", System.UriKind.Relative))
        Me.stackpanel_uc = CType(Me.FindName("stackpanel_uc"), System.Windows.Controls.StackPanel)
        Me.textblock_insert = CType(Me.FindName("textblock_insert"), System.Windows.Controls.TextBlock)
    End Sub
End Class
