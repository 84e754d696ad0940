' Restaurant records are fetched from a WCF service through an asynchronous client proxy.
' RestauranteServiceClient opens a BasicHttpBinding channel to an endpoint address read from a
' config file. GetRestaurantesAsync gives ClientBase.InvokeAsync three callbacks: one starts the
' call, one finishes it and wraps the returned collection in an object array, and one raises
' GetRestaurantesCompleted. GetRestaurantesCompletedEventArgs then unwraps element zero of that
' array as its Result. Each Restaurante setter raises PropertyChanged only when the stored value
' changes, so bound controls refresh on real changes.
Imports System
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Collections.ObjectModel


Namespace RestauranteServiceReference
    
    ''' <summary>
    ''' The contract name and namespace must match what the service sends, or the serializer will
    ''' not map incoming data to this type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Restaurante", [Namespace]:="http://schemas.datacontract.org/2004/07/SilverlightRestaurante"& _ 
        "s.Web")>  _
    Public Class Restaurante
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private LocalField As String
        
        Private NomeField As String
        
        Private PaisField As String
        
        Private PrecoField As Double
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Local() As String
            Get
                Return Me.LocalField
            End Get
            Set
                ' This is a reference comparison. A different string instance with the same text
                ' still counts as a change and raises the event. Assigning Nothing over Nothing
                ' does not raise it.
                If (Object.ReferenceEquals(Me.LocalField, value) <> true) Then
                    Me.LocalField = value
                    Me.RaisePropertyChanged("Local")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Nome() As String
            Get
                Return Me.NomeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NomeField, value) <> true) Then
                    Me.NomeField = value
                    Me.RaisePropertyChanged("Nome")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Pais() As String
            Get
                Return Me.PaisField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PaisField, value) <> true) Then
                    Me.PaisField = value
                    Me.RaisePropertyChanged("Pais")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Preco() As Double
            Get
                Return Me.PrecoField
            End Get
            Set
                ' Double.Equals compares by value and treats NaN as equal to NaN, so assigning NaN
                ' a second time raises no event.
                If (Me.PrecoField.Equals(value) <> true) Then
                    Me.PrecoField = value
                    Me.RaisePropertyChanged("Preco")
                End If
            End Set
        End Property
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The handler list is copied to a local before the Nothing test. A handler removed
            ' between the test and the call therefore still leaves a delegate to invoke.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute()>  _
    Public Interface IRestauranteService
        
        ''' <summary>
        ''' AsyncPattern makes the Begin and End pair form a single service operation named
        ''' GetRestaurantes.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true)>  _
        Function BeginGetRestaurantes(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetRestaurantes(ByVal result As System.IAsyncResult) As System.Collections.ObjectModel.ObservableCollection(Of Restaurante)
    End Interface
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class GetRestaurantesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the array returned by OnEndGetRestaurantes, whose only element is the restaurant
        ''' collection.
        ''' </summary>
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As System.Collections.ObjectModel.ObservableCollection(Of Restaurante)
            Get
                ' If the call failed or was cancelled, this throws instead of returning. In that
                ' case element zero is never read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Collections.ObjectModel.ObservableCollection(Of Restaurante))
            End Get
        End Property
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class RestauranteServiceClient
        Inherits System.ServiceModel.ClientBase(Of IRestauranteService)
        
        Public Event GetRestaurantesCompleted As System.EventHandler(Of GetRestaurantesCompletedEventArgs)
        
        ' The endpoint address is read from ServiceReferences.ClientConfig, beside this assembly.
        Public Sub New()
            ' The address is the address attribute of the first endpoint element found at any
            ' depth in the config file, which sits in the assembly's folder. A missing file or
            ' attribute makes the constructor throw.
            MyBase.New(New System.ServiceModel.BasicHttpBinding(), New System.ServiceModel.EndpointAddress(XDocument.Load(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(RestauranteServiceClient).Assembly.Location), "ServiceReferences.ClientConfig"))...<endpoint>.@address))
        End Sub
        
        Private Function OnBeginGetRestaurantes(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.Channel.BeginGetRestaurantes(callback, asyncState)
        End Function
        
        Private Function OnEndGetRestaurantes(ByVal result As System.IAsyncResult) As Object()
            ' The single result is wrapped in an array because InvokeAsync passes end results on
            ' as an object array. Result later casts index zero back to the collection.
            Return New Object() {Me.Channel.EndGetRestaurantes(result)}
        End Function
        
        Private Sub OnGetRestaurantesCompleted(ByVal state As Object)
            Dim e As InvokeAsyncCompletedEventArgs = CType(state,InvokeAsyncCompletedEventArgs)
            ' The completion values from InvokeAsync are repackaged into the typed event args, and
            ' the error and cancellation flags are carried over unchanged.
            RaiseEvent GetRestaurantesCompleted(Me, New GetRestaurantesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
        End Sub
        
        Public Sub GetRestaurantesAsync()
            ' Both Nothing arguments mean no input values and no user state, so overlapping calls
            ' cannot be told apart by UserState.
            Me.InvokeAsync(AddressOf Me.OnBeginGetRestaurantes, Nothing, AddressOf Me.OnEndGetRestaurantes, AddressOf Me.OnGetRestaurantesCompleted, Nothing)
        End Sub
    End Class
    
End Namespace
