' Wraps a WCF duplex client for the ISWLiveEliteBroker contract, handing the callback
' InstanceContext to DuplexClientBase in every constructor so the service can call back into the
' client.
Imports System.ServiceModel
Imports SWLiveBase

Friend Class CSWLiveEliteBrokerChannel

    Inherits DuplexClientBase(Of SWLiveBase.ISWLiveEliteBroker)
    Friend Sub New(ByVal callbackInstance As InstanceContext)
        MyBase.New(callbackInstance)
    End Sub


    Friend Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String)
        MyBase.New(callbackInstance, endpointConfigurationName)
    End Sub

    Friend Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String, ByVal address As String)
        MyBase.New(callbackInstance, endpointConfigurationName, address)
    End Sub

    Friend Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As EndpointAddress)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
    End Sub

    ''' <summary>
    ''' Takes the binding and address in code rather than from an endpoint in the configuration
    ''' file.
    ''' </summary>
    Friend Sub New(ByVal callbackInstance As InstanceContext, ByVal binding As Channels.Binding, ByVal remoteAddress As EndpointAddress)
        MyBase.New(callbackInstance, binding, remoteAddress)

    End Sub

    ''' <summary>
    ''' Returns the base class's typed channel, so each call made on Server is sent to the service.
    ''' </summary>
    Friend ReadOnly Property Server() As SWLiveBase.ISWLiveEliteBroker
        Get
            Return Me.Channel
        End Get
    End Property

End Class
