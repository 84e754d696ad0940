Partial Public Class App

    Public Sub InitializeComponent()
        System.Windows.Application.LoadComponent(Me, New System.Uri("/SilverlightRestaurantes;component/App.xaml", System.UriKind.Relative))
    End Sub

End Class
