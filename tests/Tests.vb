Imports System.IO
Imports System.Net
Imports belmeNia.PluginManager
Imports Xunit

''' <summary>
''' The example's plugin, but its OnLoad returns False, so FindPlugins must leave it out.
''' </summary>
Public Class RefusedPlugin
    Inherits SamplePlugin
    Implements IPlugin

    ''' <summary>
    ''' Shadows together with Implements remaps IPlugin.OnLoad for this class, so calls made through
    ''' IPlugin reach this version, while calls through SamplePlugin still reach the base one.
    ''' </summary>
    Public Shadows Function OnLoad() As Boolean Implements IPlugin.OnLoad
        Return False
    End Function
End Class

''' <summary>
''' FindPlugins must pass over AbstractPlugin and ThrowingPlugin and still keep KeptPlugin, which
''' comes after them in this DLL.
''' </summary>
Public MustInherit Class AbstractPlugin
    Inherits SamplePlugin
End Class

''' <summary>
''' Its OnLoad throws, and the test expects FindPlugins to skip it and go on to later types.
''' </summary>
Public Class ThrowingPlugin
    Inherits SamplePlugin
    Implements IPlugin

    Public Shadows Function OnLoad() As Boolean Implements IPlugin.OnLoad
        Throw New InvalidOperationException()
    End Function
End Class

''' <summary>
''' It does not remap OnLoad, so IPlugin.OnLoad still runs SamplePlugin's version and returns True;
''' being concrete, it is kept although its base is abstract.
''' </summary>
Public Class KeptPlugin
    Inherits AbstractPlugin
End Class

Public Class PluginManagerTests
    ''' <summary>
    ''' Finds the plugins in a new temporary folder that holds copies of the example's DLL and of
    ''' this one, and a text file.
    ''' </summary>
    Private Shared Function FoundPlugins() As PluginCollection
        ' Each call gets its own new folder, so the tests share no files.
        Dim folder As String = Directory.CreateTempSubdirectory().FullName
        ' SamplePlugin brings in the example's DLL, and RefusedPlugin brings in this test DLL with
        ' all of its plugin types.
        For Each plugin As Type In {GetType(SamplePlugin), GetType(RefusedPlugin)}
            File.Copy(plugin.Assembly.Location, Path.Combine(folder, Path.GetFileName(plugin.Assembly.Location)))
        Next
        ' The text file checks that a file which is not an assembly is passed over without
        ' failing.
        File.WriteAllText(Path.Combine(folder, "notes.txt"), "not an assembly")
        Return New PluginLocator().FindPlugins(folder)
    End Function

    <Fact>
    Public Sub FindPluginsKeepsThoseWhoseOnLoadReturnsTrue()
        Dim plugins As PluginCollection = FoundPlugins()
        ' Sorting makes the check independent of search order; RefusedPlugin, ThrowingPlugin and
        ' AbstractPlugin must all be absent.
        Assert.Equal({"KeptPlugin", "SamplePlugin"}, plugins.Cast(Of IPlugin)().Select(Function(p) p.GetType().Name).Order())
        Assert.Null(New PluginLocator().FindPlugins(Path.Combine(Path.GetTempPath(), "no-such-folder")))
    End Sub

    <Fact>
    Public Sub FoundPluginsAreRelayedAndAddedOnesAreNot()
        Dim plugins As PluginCollection = FoundPlugins()
        Dim added As New SamplePlugin()
        plugins.Add(added)
        Dim relayed As New List(Of Object)
        AddHandler plugins.PluginStateChanged, Sub(plugin, previous, current) relayed.Add({plugin, previous, current})
        ' Only this found plugin's change should arrive, with Stopped as the previous state; the
        ' added plugin's Start raises its own event but is expected not to be relayed.
        plugins.Item(0).Start()
        added.Start()
        Assert.Equal({New Object() {plugins.Item(0), PluginState.Stopped, PluginState.Running}}, relayed)
    End Sub

    <Fact>
    Public Sub ItemFindsByIndexOrByNameIgnoringCase()
        Dim first As New SamplePlugin()
        Dim second As New SamplePlugin()
        Dim plugins As New PluginCollection()
        ' Both plugins are named Sample, so the lookup by name must return the first one.
        plugins.AddRange({first, second})
        Assert.Same(second, plugins.Item(1))
        Assert.Same(first, plugins.Item("SAMPLE"))
        Assert.Null(plugins.Item("Logger"))
    End Sub

    <Fact>
    Public Sub AddAddRangeAndRemoveKeepTheCount()
        Dim first As New SamplePlugin()
        Dim plugins As New PluginCollection()
        plugins.Add(first)
        plugins.AddRange({New SamplePlugin(), New SamplePlugin()})
        ' Remove goes by reference, so the two unnamed plugins remain.
        plugins.Remove(first)
        Assert.Equal(2, plugins.Count)
        Assert.DoesNotContain(first, plugins.Cast(Of IPlugin)())
    End Sub

    <Fact>
    Public Sub HostDrivesAFoundPluginThroughTheContract()
        ' Item(0) may be KeptPlugin or SamplePlugin; both run SamplePlugin's code, so every
        ' assertion holds either way.
        Dim sample As IPlugin = FoundPlugins().Item(0)
        ' VB's And does not short-circuit, so Pause runs even if Start returns False.
        Assert.True(sample.Start() And sample.Pause())
        Assert.Equal(PluginState.Paused, sample.State)
        Assert.True(sample.Resume() And sample.OnPacketArrive(IPAddress.Loopback, New PackMon.Packet()))
        ' KeptPlugin inherits the name Sample, so the expected text is the same for both possible
        ' plugins.
        Assert.Equal("Sample got data", CStr(sample.DataExchange("data")))
        Assert.True(sample.Stop())
        Assert.Equal(PluginState.Stopped, sample.State)
    End Sub
End Class
