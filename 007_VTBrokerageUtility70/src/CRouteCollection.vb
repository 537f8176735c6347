Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' A broker client's order routes by name; the default is the one flagged so, else the first.
''' </summary>
Public Class CRouteCollection
    Implements IRouteCollection

    ''' <summary>
    ''' Each route name is kept once, case ignored, in the order routes were first added.
    ''' </summary>
    Private ReadOnly mcolRoutes As New Generic.List(Of IRoute)

    Private Function IndexOf(ByVal sRouteName As String) As Integer
        ' Lookups match the stored route's own Name, not the name that was given to AddRoute.
        Return mcolRoutes.FindIndex(Function(o) String.Equals(o.Name, sRouteName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Sub ClearRoutes() Implements IRouteCollection.ClearRoutes
        mcolRoutes.Clear()
    End Sub

    Public Sub RemoveRoute(ByVal sRouteName As String) Implements IRouteCollection.RemoveRoute
        Dim nIndex As Integer = IndexOf(sRouteName)
        If nIndex >= 0 Then mcolRoutes.RemoveAt(nIndex)
    End Sub

    Public Function ContainsRoute(ByVal sRouteName As String) As Boolean Implements IRouteCollection.ContainsRoute
        Return IndexOf(sRouteName) >= 0
    End Function

    Public Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute) Implements IRouteCollection.AddRoute
        Dim nIndex As Integer = IndexOf(sRouteName)
        ' The slot is found by sRouteName, but later lookups find the route only by oRoute.Name.
        If nIndex >= 0 Then mcolRoutes(nIndex) = oRoute Else mcolRoutes.Add(oRoute)
    End Sub

    Default Public Property Route(ByVal sRouteName As String) As IRoute Implements IRouteCollection.Route
        Get
            Dim nIndex As Integer = IndexOf(sRouteName)
            If nIndex >= 0 Then Return mcolRoutes(nIndex)
            Return Nothing
        End Get
        Set(ByVal Value As IRoute)
            ' The setter stores under the route's index name through AddRoute, so it replaces or
            ' appends.
            AddRoute(sRouteName, Value)
        End Set
    End Property

    Public ReadOnly Property DefaultRoute() As IRoute Implements IRouteCollection.DefaultRoute
        Get
            ' The first route flagged as default wins; with none flagged the first route is used,
            ' and Nothing comes back when there are no routes.
            Return If(mcolRoutes.Find(Function(o) o.DefaultRoute), mcolRoutes.FirstOrDefault)
        End Get
    End Property

    Public ReadOnly Property Routes() As IRoute() Implements IRouteCollection.Routes
        Get
            ' A new array, so changing it leaves the collection unchanged.
            Return mcolRoutes.ToArray
        End Get
    End Property

    Public ReadOnly Property NumRoutes() As Integer Implements IRouteCollection.NumRoutes
        Get
            Return mcolRoutes.Count
        End Get
    End Property

End Class
