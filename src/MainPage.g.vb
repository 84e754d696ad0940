Partial Public Class MainPage

    Friend WithEvents RestauranteComboBox As System.Windows.Controls.ComboBox

    Friend WithEvents RestauranteDetailGrid As System.Windows.Controls.Grid

    Public Sub InitializeComponent()
        System.Windows.Application.LoadComponent(Me, New System.Uri("/SilverlightRestaurantes;component/MainPage.xaml", System.UriKind.Relative))
        Me.RestauranteComboBox = CType(Me.FindName("RestauranteComboBox"), System.Windows.Controls.ComboBox)
        Me.RestauranteDetailGrid = CType(Me.FindName("RestauranteDetailGrid"), System.Windows.Controls.Grid)
    End Sub

End Class
