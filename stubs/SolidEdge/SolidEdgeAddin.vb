' Stand-in for the add-in base class of Solid Edge's add-in framework: Solid Edge calls ISolidEdgeAddIn,
' the base class hands each call on to the Overridable Addin* methods that an add-in overrides.
Imports System.Runtime.InteropServices
Imports SolidEdgeFramework_VALRETIA

<ComVisible(True)>
Public MustInherit Class SolidEdgeAddin
    Implements ISolidEdgeAddIn

    Public Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As SeConnectMode, ByVal AddInInstance As AddIn) Implements ISolidEdgeAddIn.OnConnection
        AddinOnConnection(CType(Application, SolidEdgeFramework_VALRETIA.Application), ConnectMode, AddInInstance)
    End Sub

    Public Sub OnConnectToEnvironment(ByVal EnvCatID As String, ByVal pEnvironment As Object, ByVal bFirstTime As Boolean) Implements ISolidEdgeAddIn.OnConnectToEnvironment
        AddinOnConnectToEnvironment(CType(pEnvironment, SolidEdgeFramework_VALRETIA.Environment), bFirstTime)
    End Sub

    Public Sub OnDisconnection(ByVal DisconnectMode As SeDisconnectMode) Implements ISolidEdgeAddIn.OnDisconnection
        AddinOnDisconnection(DisconnectMode)
    End Sub

    Public Overridable Sub AddinOnConnection(ByVal application As SolidEdgeFramework_VALRETIA.Application, ByVal ConnectMode As SeConnectMode, ByVal AddInInstance As AddIn)
    End Sub

    Public Overridable Sub AddinOnConnectToEnvironment(ByVal environment As SolidEdgeFramework_VALRETIA.Environment, ByVal firstTime As Boolean)
    End Sub

    Public Overridable Sub AddinOnDisconnection(ByVal DisconnectMode As SeDisconnectMode)
    End Sub
End Class
