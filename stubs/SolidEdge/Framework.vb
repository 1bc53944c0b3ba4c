' Stand-in for Solid Edge's SolidEdgeFramework interop: the application, its environments, command bars,
' the add-in object (with a working connection point for the add-in's event sink), documents, and
' commands with their mouse. It is not Solid Edge; methods named Raise*/Fire* let a host drive it.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Namespace SolidEdgeFramework_VALRETIA

    Public Enum SeConnectMode
        seConnectAtStartup = 0
        seConnectByUser = 1
        seConnectExternally = 2
    End Enum

    Public Enum SeDisconnectMode
        seDisconnectAtShutdown = 0
        seDisconnectByUser = 1
        seDisconnectExternally = 2
    End Enum

    Public Enum SeControlType
        seControlButton = 2
    End Enum

    Public Enum DocumentTypeConstants
        igUnknownDocument = 0
        igPartDocument = 1
        igDraftDocument = 2
        igAssemblyDocument = 3
        igSheetMetalDocument = 4
        igWeldmentDocument = 6
        igWeldmentAssemblyDocument = 7
    End Enum

    Public Interface ISolidEdgeAddIn
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As SeConnectMode, ByVal AddInInstance As AddIn)
        Sub OnConnectToEnvironment(ByVal EnvCatID As String, ByVal pEnvironment As Object, ByVal bFirstTime As Boolean)
        Sub OnDisconnection(ByVal DisconnectMode As SeDisconnectMode)
    End Interface

    Public Interface ISEAddInEx
        Sub SetAddInInfo(ByVal InstanceHandle As Integer, ByVal EnvCatID As String, ByVal CategoryName As String, ByVal IDColorBitmapMedium As Integer, ByVal IDColorBitmapLarge As Integer, ByVal IDMonochromeBitmapMedium As Integer, ByVal IDMonochromeBitmapLarge As Integer, ByVal NumberOfCommands As Integer, ByRef CommandNames As Array, ByRef CommandIDs As Array)
        Function AddCommandBarButton(ByVal EnvCatID As String, ByVal CommandBarName As String, ByVal CommandID As Integer) As CommandBarButton
    End Interface

    <Guid("4F8C8A7C-2D3B-4E7A-9C7E-5B1D3E2A6F01")>
    Public Interface ISEAddInEventsEx
        Sub OnCommand(ByVal CommandID As Integer)
        Sub OnCommandUpdateUI(ByVal CommandID As Integer, ByRef CommandFlags As Integer, ByRef MenuItemText As String, ByRef BitmapID As Integer)
        Sub OnCommandHelp(ByVal hFrameWnd As Integer, ByVal HelpCommandID As Integer, ByVal CommandID As Integer)
        Sub OnCommand1(ByVal CommandID As Integer)
        Sub OnCommandUpdateUI1(ByVal CommandID As Integer, ByRef CommandFlags As Integer, ByRef MenuItemText As String, ByRef BitmapID As Integer)
        Sub OnCommandHelp1(ByVal hFrameWnd As Integer, ByVal HelpCommandID As Integer, ByVal CommandID As Integer)
        Sub OnCommandOnLineHelp(ByVal HelpCommandID As Integer, ByVal CommandID As Integer, ByRef HelpURL As String)
    End Interface

    Public Interface ISEApplicationEvents_Event
        Event AfterEnvironmentActivate(ByVal theEnvironment As Object)
        Event AfterDocumentOpen(ByVal theDocument As Object)
        Event BeforeCommandRun(ByVal theCommandID As Integer)
        Event AfterCommandRun(ByVal theCommandID As Integer)
    End Interface

    Public Class ApplicationEvents
        Implements ISEApplicationEvents_Event
        Public Event AfterEnvironmentActivate(ByVal theEnvironment As Object) Implements ISEApplicationEvents_Event.AfterEnvironmentActivate
        Friend Sub FireAfterEnvironmentActivate(ByVal theEnvironment As Object)
            RaiseEvent AfterEnvironmentActivate(theEnvironment)
        End Sub
    End Class

    Partial Public Class Application
        Private _events As New ApplicationEvents
        Private _environments As New Environments
        Private _documents As Documents
        Private _activeEnvironment As String = "Application"

        Public Sub New(ByVal MajorVersion As Integer)
            Version = MajorVersion.ToString() & ".00.00.00"
            _documents = New Documents(Me)
        End Sub

        Public Property Version As String
        Public Property Visible As Boolean = True
        Public Property hWnd As Integer
        ''' <summary>1 = minimized.</summary>
        Public Property WindowState As Integer
        Public Property StatusBar As String = ""
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property ApplicationEvents As Object
            Get
                Return _events
            End Get
        End Property
        Public ReadOnly Property Environments As Environments
            Get
                Return _environments
            End Get
        End Property
        Public ReadOnly Property ActiveEnvironment As String
            Get
                Return _activeEnvironment
            End Get
        End Property
        Public ReadOnly Property Documents As Documents
            Get
                Return _documents
            End Get
        End Property
        Public Property ActiveDocument As Object

        Public ReadOnly Property ActiveDocumentType As DocumentTypeConstants
            Get
                If ActiveDocument Is Nothing Then Return DocumentTypeConstants.igUnknownDocument
                Return CType(ActiveDocument, SolidEdgeDocument).Type
            End Get
        End Property
        ''' <summary>The command a tool created last; the host raises its events.</summary>
        Public Property ActiveCommand As Command

        Public Function CreateCommand(ByVal CommandFlags As Integer) As Command
            ActiveCommand = New Command(Me, CommandFlags)
            Return ActiveCommand
        End Function

        ''' <summary>Makes the named environment the active one and raises AfterEnvironmentActivate.</summary>
        Public Sub ActivateEnvironment(ByVal Name As String)
            Dim env As Environment = _environments.Item(Name)
            _activeEnvironment = env.Name
            _events.FireAfterEnvironmentActivate(env)
        End Sub
    End Class

    Public Class Environments
        Implements IEnumerable
        Private _list As New List(Of Environment)

        Public Sub New()
            For Each e As String() In {New String() {"Application", "{26618394-09D6-11D1-BA07-080036230602}"},
                                       New String() {"Part", "{26618396-09D6-11D1-BA07-080036230602}"},
                                       New String() {"Assembly", "{26618395-09D6-11D1-BA07-080036230602}"},
                                       New String() {"Detail", "{08244193-B78D-11D2-9216-00C04F79BE98}"},
                                       New String() {"SheetMetal", "{26618398-09D6-11D1-BA07-080036230602}"},
                                       New String() {"DMPart", "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}"},
                                       New String() {"DMSheetMetal", "{9CBF2809-FF80-4DBC-98F2-B82DABF3530F}"},
                                       New String() {"DMAssembly", "{2C3C2A72-3A4A-471D-98B5-E3A8CFA4A2BF}"}}
                _list.Add(New Environment(e(0), e(1)))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>By name, by CATID (any case) or by 1-based position.</summary>
        Public Function Item(ByVal Index As Object) As Environment
            If TypeOf Index Is String Then
                Return _list.First(Function(e) String.Equals(e.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(e.CATID, CStr(Index), StringComparison.OrdinalIgnoreCase))
            End If
            Return _list(CInt(Index) - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Environment
        Private _bars As New CommandBars

        Public Sub New(ByVal Name As String, ByVal CATID As String)
            Me.Name = Name
            Me.CATID = CATID
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property CATID As String
        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return _bars
            End Get
        End Property
        ''' <summary>Command names the add-in registered with SetAddInInfo, in order, with their ids.</summary>
        Public ReadOnly Property AddInCommandNames As New List(Of String)
        Public ReadOnly Property AddInCommandIDs As New List(Of Integer)
    End Class

    Public Class CommandBars
        Public ReadOnly Property Buttons As New List(Of CommandBarButton)

        Public Function FindControl(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Tag As Object = Nothing, Optional ByVal Visible As Object = Nothing) As Object
            ' Only Id is matched here, and Type, Tag and Visible are ignored. An omitted Id
            ' becomes 0. The Office-style FindControl also filters by type, tag and visibility.
            Return Buttons.FirstOrDefault(Function(b) b.Id = CInt(Id))
        End Function
    End Class

    Public Class CommandBarButton
        Public Property Id As Integer
        Public Property Caption As String
        Public Property FaceFile As String
        Public Property Style As Integer
        Public Property HelpContextId As Integer

        Public Sub LoadFace(ByVal FileName As String)
            FaceFile = FileName
        End Sub
    End Class

    ''' <summary>The add-in object Solid Edge hands to an add-in; it is the source of the add-in's command events.</summary>
    Public Class AddIn
        Implements ISEAddInEx, IConnectionPointContainer, IConnectionPoint

        Private _sinks As New Dictionary(Of Integer, ISEAddInEventsEx)
        Private _nextCookie As Integer = 1

        Public Sub New(ByVal Application As Application, ByVal GUID As String)
            Me.Application = Application
            Me.GUID = GUID
        End Sub

        Public ReadOnly Property Application As Object
        Public ReadOnly Property GUID As String
        Public Property Description As String
        Public Property GuiVersion As Integer

        ''' <summary>The advised event sinks (the add-in itself once it has hooked its events).</summary>
        Public ReadOnly Property Sinks As ICollection(Of ISEAddInEventsEx)
            Get
                Return _sinks.Values
            End Get
        End Property

        Public Sub SetAddInInfo(ByVal InstanceHandle As Integer, ByVal EnvCatID As String, ByVal CategoryName As String, ByVal IDColorBitmapMedium As Integer, ByVal IDColorBitmapLarge As Integer, ByVal IDMonochromeBitmapMedium As Integer, ByVal IDMonochromeBitmapLarge As Integer, ByVal NumberOfCommands As Integer, ByRef CommandNames As Array, ByRef CommandIDs As Array) Implements ISEAddInEx.SetAddInInfo
            Dim env As Environment = CType(Application, Application).Environments.Item(EnvCatID)
            env.AddInCommandNames.Clear()
            env.AddInCommandIDs.Clear()
            For i As Integer = 0 To NumberOfCommands - 1
                env.AddInCommandNames.Add(CStr(CommandNames.GetValue(i)))
                env.AddInCommandIDs.Add(CInt(CommandIDs.GetValue(i)))
            Next
        End Sub

        Public Function AddCommandBarButton(ByVal EnvCatID As String, ByVal CommandBarName As String, ByVal CommandID As Integer) As CommandBarButton Implements ISEAddInEx.AddCommandBarButton
            Dim btn As New CommandBarButton With {.Id = CommandID, .Caption = CommandBarName}
            CType(Application, Application).Environments.Item(EnvCatID).CommandBars.Buttons.Add(btn)
            Return btn
        End Function

        Public Sub EnumConnectionPoints(ByRef ppEnum As IEnumConnectionPoints) Implements IConnectionPointContainer.EnumConnectionPoints
            ' This stub throws instead of handing out an enumerator. A COM connection point
            ' container is expected to enumerate the connection points it supports.
            Throw New NotSupportedException()
        End Sub

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As IConnectionPoint) Implements IConnectionPointContainer.FindConnectionPoint
            ' An interface other than ISEAddInEventsEx gives Nothing here. A COM container reports
            ' CONNECT_E_NOCONNECTION instead, which reaches .NET callers through interop as an
            ' exception.
            ppCP = If(riid = GetType(ISEAddInEventsEx).GUID, Me, Nothing)
        End Sub

        Public Sub GetConnectionInterface(ByRef pIID As Guid) Implements IConnectionPoint.GetConnectionInterface
            pIID = GetType(ISEAddInEventsEx).GUID
        End Sub

        Public Sub GetConnectionPointContainer(ByRef ppCPC As IConnectionPointContainer) Implements IConnectionPoint.GetConnectionPointContainer
            ppCPC = Me
        End Sub

        Public Sub Advise(pUnkSink As Object, ByRef pdwCookie As Integer) Implements IConnectionPoint.Advise
            pdwCookie = _nextCookie
            _nextCookie += 1
            _sinks.Add(pdwCookie, CType(pUnkSink, ISEAddInEventsEx))
        End Sub

        Public Sub Unadvise(dwCookie As Integer) Implements IConnectionPoint.Unadvise
            _sinks.Remove(dwCookie)
        End Sub

        Public Sub EnumConnections(ByRef ppEnum As IEnumConnections) Implements IConnectionPoint.EnumConnections
            Throw New NotSupportedException()
        End Sub
    End Class

    Partial Public Class Documents
        Implements IEnumerable
        Private _app As Application
        Private _list As New List(Of SolidEdgeDocument)

        Public Sub New(ByVal Application As Application)
            _app = Application
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>1-based position or document name.</summary>
        Public Function Item(ByVal Index As Object) As Object
            If TypeOf Index Is String Then Return _list.First(Function(d) d.Name = CStr(Index) OrElse d.FullName = CStr(Index))
            Return _list(CInt(Index) - 1)
        End Function

        ''' <summary>Adds a document made by the host (or a test) and makes it the active one.</summary>
        Public Function AddDocument(ByVal Document As SolidEdgeDocument) As SolidEdgeDocument
            Document.Application = _app
            _list.Add(Document)
            _app.ActiveDocument = Document
            Return Document
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Partial Public Class SolidEdgeDocument
        Public Property Application As Object
        Public Property Name As String = "Document1"
        Public Property FullName As String = ""
        Public Property Path As String = ""
        Public Property Type As DocumentTypeConstants
        Public Property [ReadOnly] As Boolean
        Public Property Dirty As Boolean
    End Class

    Public Interface DISECommand
        Property Done As Boolean
        Sub Start()
    End Interface

    ''' <summary>A command a tool creates with Application.CreateCommand; the host raises its events.</summary>
    Partial Public Class Command
        Implements DISECommand
        Private _app As Application
        Private _done As Boolean

        Public Event Activate()
        Public Event Deactivate()
        Public Event Terminate()
        Public Event Idle(ByVal lCount As Integer, ByRef pbMore As Boolean)
        Public Event KeyPress(ByRef KeyAscii As Short)

        Public Sub New(ByVal Application As Application, ByVal Flags As Integer)
            _app = Application
            Me.Flags = Flags
            Mouse = New Mouse
        End Sub

        Public ReadOnly Property Flags As Integer
        Public ReadOnly Property Mouse As Mouse
        Public ReadOnly Property UndoTransactions As New List(Of String)

        Public Sub Start() Implements DISECommand.Start
            RaiseEvent Activate()
        End Sub

        ''' <summary>Setting Done ends the command: Solid Edge raises Terminate.</summary>
        Public Property Done As Boolean Implements DISECommand.Done
            Get
                Return _done
            End Get
            Set(value As Boolean)
                Dim wasDone As Boolean = _done
                _done = value
                If value AndAlso Not wasDone Then
                    RaiseEvent Terminate()
                    If _app.ActiveCommand Is Me Then _app.ActiveCommand = Nothing
                End If
            End Set
        End Property

        Public Sub BeginUndoTransaction(ByVal Name As String)
            UndoTransactions.Add(Name)
        End Sub

        ''' <summary>
        ''' The body is empty in this stub, so nothing closes the transaction that
        ''' BeginUndoTransaction only recorded by name. In Solid Edge this call ends the undo
        ''' transaction.
        ''' </summary>
        Public Sub EndUndoTransaction()
        End Sub

        Public Sub FireDeactivate()
            RaiseEvent Deactivate()
        End Sub

        Public Sub FireIdle(ByVal lCount As Integer, ByRef pbMore As Boolean)
            RaiseEvent Idle(lCount, pbMore)
        End Sub
    End Class

    ''' <summary>The mouse of a command; the host raises its events with the position and the picked object.</summary>
    Partial Public Class Mouse
        Public Event MouseDown(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        Public Event MouseUp(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        Public Event MouseMove(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        Public Event MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)

        Public Property LocateMode As Integer
        Public Property WindowTypes As Integer
        Public Property ScaleMode As Integer
        Public ReadOnly Property LocateFilters As New List(Of Integer)

        Public Sub AddToLocateFilter(ByVal Filter As Integer)
            LocateFilters.Add(Filter)
        End Sub

        Public Sub ClearLocateFilter()
            LocateFilters.Clear()
        End Sub

        ''' <summary>A click as Solid Edge reports it: MouseDown, MouseUp, then MouseClick.</summary>
        Public Sub FireClick(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal Picked As Object, Optional ByVal Button As Short = 1, Optional ByVal Shift As Short = 0, Optional ByVal Window As Object = Nothing)
            RaiseEvent MouseDown(Button, Shift, dX, dY, dZ, Window, 0, Picked)
            RaiseEvent MouseUp(Button, Shift, dX, dY, dZ, Window, 0, Picked)
            RaiseEvent MouseClick(Button, Shift, dX, dY, dZ, Window, 0, Picked)
        End Sub
    End Class

End Namespace

Namespace SolidEdgeInstallData_VALRETIA
    ''' <summary>Stand-in for Solid Edge's install data: the version and languages of the stand-in.</summary>
    Public Class SEInstallData
        ''' <summary>Set by the host: the major version the stand-in Application reports.</summary>
        Public Shared Property MajorVersion As Integer = 110
        Public Shared Property LanguageID As Integer = 1031

        Public Function GetVersion() As String
            Return MajorVersion.ToString() & ".00"
        End Function

        Public Function GetLanguageID() As Integer
            Return LanguageID
        End Function

        Public Function GetRuntimeLanguageID() As Integer
            Return LanguageID
        End Function
    End Class
End Namespace
