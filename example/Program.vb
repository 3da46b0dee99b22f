Imports System.Net
Imports belmeNia.PluginManager

''' <summary>
''' The example's one plugin; the example's own DLL holds it, so the host finds it there.
''' </summary>
Public Class SamplePlugin
    Implements IPlugin

    Public Event StateChanged(ByVal Plugin As IPlugin, ByVal PreviousState As PluginState, ByVal CurrentState As PluginState) Implements IPlugin.StateChanged
    Public ReadOnly Property Name() As String = "Sample" Implements IPlugin.Name
    Public ReadOnly Property Author() As String = "belmeNia" Implements IPlugin.Author
    Public ReadOnly Property Description() As String = "Counts the packets it gets" Implements IPlugin.Description
    Public ReadOnly Property Version() As String = "1.0" Implements IPlugin.Version
    ''' <summary>
    ''' Holds the enum's default value until the first transition; the tests expect a freshly found
    ''' plugin's first Start to report Stopped as the previous state.
    ''' </summary>
    Private iState As PluginState
    Private iPackets As Integer

    Public Property State() As PluginState Implements IPlugin.State
        Get
            Return iState
        End Get
        Set(ByVal value As PluginState)
            ' The old state is kept before the assignment so handlers receive both ends of the
            ' transition; the event is raised even when the value does not change, so Resume while
            ' already Running reports Running -> Running.
            Dim previous As PluginState = iState
            iState = value
            RaiseEvent StateChanged(Me, previous, value)
        End Set
    End Property

    ''' <summary>
    ''' None of the four lifecycle methods checks the current state, so any call order is accepted
    ''' and each returns True; Start and Resume both lead to Running.
    ''' </summary>
    Public Function Start() As Boolean Implements IPlugin.Start
        State = PluginState.Running
        Return True
    End Function

    Public Function [Stop]() As Boolean Implements IPlugin.Stop
        State = PluginState.Stopped
        Return True
    End Function

    Public Function Pause() As Boolean Implements IPlugin.Pause
        State = PluginState.Paused
        Return True
    End Function

    Public Function [Resume]() As Boolean Implements IPlugin.Resume
        State = PluginState.Running
        Return True
    End Function

    ''' <summary>
    ''' The packet's contents are never read; each call only adds one to this instance's count, so
    ''' the second packet prints as packet 2.
    ''' </summary>
    Public Function OnPacketArrive(ByVal IP As IPAddress, ByVal Packet As PackMon.Packet) As Boolean Implements IPlugin.OnPacketArrive
        iPackets += 1
        Console.WriteLine("{0}: packet {1} from {2}", Name, iPackets, IP)
        Return True
    End Function

    ''' <summary>
    ''' For the input "hello" this returns "Sample got hello"; with Nothing, the ToString call
    ''' throws a NullReferenceException.
    ''' </summary>
    Public Function DataExchange(ByVal objData As Object) As Object Implements IPlugin.DataExchange
        Return Name & " got " & objData.ToString()
    End Function

    ''' <summary>
    ''' The tests expect FindPlugins to keep a plugin only when this returns True.
    ''' </summary>
    Public Function OnLoad() As Boolean Implements IPlugin.OnLoad
        Return True
    End Function

    Public Sub OnAbout() Implements IPlugin.OnAbout
        Console.WriteLine("{0} {1} by {2}: {3}", Name, Version, Author, Description)
    End Sub

    Public Sub OnConfigure() Implements IPlugin.OnConfigure
        Console.WriteLine("{0}: nothing to configure", Name)
    End Sub
End Class

''' <summary>
''' The host: finds the plugins in the folder given, else in its own, and drives each one.
''' </summary>
Module Program
    Function Main(ByVal args() As String) As Integer
        ' Without an argument the host searches its own base directory, where the example's DLL
        ' and so SamplePlugin sit.
        Dim folder As String = If(args.Length > 0, args(0), AppContext.BaseDirectory)
        Dim plugins As PluginCollection = New PluginLocator().FindPlugins(folder)
        ' A Nothing result is read as a missing folder, and the host exits with code 1.
        If plugins Is Nothing Then
            Console.Error.WriteLine("The folder {0} doesn't exist.", folder)
            Return 1
        End If
        ' The handler is attached only after the search, so transitions during loading are not
        ' printed; the tests expect found plugins' changes to be relayed here.
        AddHandler plugins.PluginStateChanged, Sub(plugin, previous, current) Console.WriteLine("{0}: {1} -> {2}", plugin.Name, previous, current)
        ' Each plugin goes Start, Pause, Resume, Stop, and each step prints one transition through
        ' the handler above.
        For Each plugin As IPlugin In plugins
            plugin.OnAbout()
            plugin.OnConfigure()
            plugin.Start()
            plugin.OnPacketArrive(IPAddress.Loopback, New PackMon.Packet())
            Console.WriteLine(plugin.DataExchange("hello"))
            plugin.Pause()
            plugin.Resume()
            plugin.Stop()
            ' Lookup by the upper-cased name relies on Item(String) ignoring case, as the tests
            ' expect; with duplicate names the first match is returned.
            Console.WriteLine("Item(""{0}"") found {1}", UCase(plugin.Name), plugins.Item(UCase(plugin.Name)).Name)
        Next
        Return 0
    End Function
End Module
