Partial Public Class ULControl
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As System.Windows.Controls.Grid
    Friend WithEvents xxf As System.Windows.Controls.Grid
    Friend WithEvents myImage As System.Windows.Controls.Image
    Friend WithEvents myList As System.Windows.Controls.ListBox
    Friend WithEvents SelectImageButton As System.Windows.Controls.Button
    Friend WithEvents upbutton As System.Windows.Controls.Button
    Friend WithEvents TextBoxName As System.Windows.Controls.TextBox
    Friend WithEvents TextBoxContent As System.Windows.Controls.TextBox
    Friend WithEvents TextBoxTag As System.Windows.Controls.TextBox
    Friend WithEvents TextBoxType As System.Windows.Controls.TextBox
    Friend WithEvents submitbutton As System.Windows.Controls.Button
    Friend WithEvents textBlock_msg As System.Windows.Controls.TextBlock

    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        System.Windows.Application.LoadComponent(Me, New System.Uri("/SilverlightApplication10;component/ULControl.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), System.Windows.Controls.Grid)
        Me.xxf = CType(Me.FindName("xxf"), System.Windows.Controls.Grid)
        Me.myImage = CType(Me.FindName("myImage"), System.Windows.Controls.Image)
        Me.myList = CType(Me.FindName("myList"), System.Windows.Controls.ListBox)
        Me.SelectImageButton = CType(Me.FindName("SelectImageButton"), System.Windows.Controls.Button)
        Me.upbutton = CType(Me.FindName("upbutton"), System.Windows.Controls.Button)
        Me.TextBoxName = CType(Me.FindName("TextBoxName"), System.Windows.Controls.TextBox)
        Me.TextBoxContent = CType(Me.FindName("TextBoxContent"), System.Windows.Controls.TextBox)
        Me.TextBoxTag = CType(Me.FindName("TextBoxTag"), System.Windows.Controls.TextBox)
        Me.TextBoxType = CType(Me.FindName("TextBoxType"), System.Windows.Controls.TextBox)
        Me.submitbutton = CType(Me.FindName("submitbutton"), System.Windows.Controls.Button)
        Me.textBlock_msg = CType(Me.FindName("textBlock_msg"), System.Windows.Controls.TextBlock)
    End Sub
End Class
