' Defines what each plugin exposes: descriptive properties, a settable State whose changes
' StateChanged reports with the previous and current values, lifecycle and packet hooks, and a
' free-form DataExchange call.
Option Strict On

Imports System.Net

Namespace belmeNia.PluginManager
    Public Interface IPlugin
        Event StateChanged(ByVal Plugin As IPlugin, ByVal PreviousState As PluginState, ByVal CurrentState As PluginState)
        ReadOnly Property Name() As String
        ReadOnly Property Author() As String
        ReadOnly Property Description() As String
        ReadOnly Property Version() As String
        Property State() As PluginState
        Function Start() As Boolean
        Function [Stop]() As Boolean
        Function Pause() As Boolean
        Function [Resume]() As Boolean
        Function OnPacketArrive(ByVal IP As IPAddress, ByVal Packet As PackMon.Packet) As Boolean
        Function DataExchange(ByVal objData As Object) As Object
        ''' <summary>
        ''' The locator calls this right after construction, and a False result or an exception
        ''' keeps the plugin out of its collection.
        ''' </summary>
        Function OnLoad() As Boolean
        Sub OnAbout()
        Sub OnConfigure()
    End Interface
End Namespace
