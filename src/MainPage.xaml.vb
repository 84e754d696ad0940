Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Media.Animation
Imports System.ServiceModel
Imports SilverlightRestaurantes.RestauranteServiceReference


Partial Public Class MainPage
    Inherits UserControl

    Public Sub New()
        InitializeComponent()

        ' ---- Chamando o serviço WCF de forma assíncrona
        ' 1. Instanciar o proxy para chamar o serviço

        Dim proxy As New SilverlightRestaurantes.RestauranteServiceReference.RestauranteServiceClient()

        ' 2. registrar o manipulador do evento que será chamado 
        AddHandler proxy.GetRestaurantesCompleted, AddressOf proxy_GetRestaurantesCompleted

        ' 3. Chamar o método assíncrono do proxy (serviço)
        proxy.GetRestaurantesAsync()
    End Sub


    Private Sub proxy_GetRestaurantesCompleted(ByVal sender As Object,
        ByVal e As GetRestaurantesCompletedEventArgs)

        ' Reading Result rethrows the error of a failed or cancelled call here, which then reaches
        ' Application_UnhandledException and leaves the list empty.
        Me.RestauranteComboBox.ItemsSource = e.Result
    End Sub

    Private Sub RestauranteComboBox_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        Dim selectedRestaurante As Restaurante = TryCast(
            TryCast(sender, ComboBox).SelectedItem,
            Restaurante
        )
        ' With no selection, or an item that is not a Restaurante, this is Nothing and the detail
        ' bindings show empty text.
        Me.RestauranteDetailGrid.DataContext = selectedRestaurante
    End Sub

End Class
