' Holds loaded plugins in a typed list and merges every plugin's StateChanged into one
' PluginStateChanged event. The locator attaches this collection's StateChanged method to each
' plugin before adding it, so a single subscriber here hears all of them.
Option Strict On
Namespace belmeNia.PluginManager
    Public Class PluginCollection
        Inherits System.Collections.CollectionBase

        Public Event PluginStateChanged(ByVal Plugin As IPlugin, ByVal PreviousState As PluginState, ByVal CurrentState As PluginState)

        Public Overridable Sub Add(ByVal Plugin As IPlugin)
            Me.InnerList.Add(Plugin)
        End Sub

        Public Overridable Sub AddRange(ByVal Plugin() As IPlugin)
            Me.InnerList.AddRange(Plugin)
        End Sub

        ''' <summary>
        ''' An Index outside the list makes the inner list throw instead of returning Nothing.
        ''' </summary>
        Public Function Item(ByVal Index As Integer) As IPlugin
            Return CType(Me.InnerList.Item(Index), IPlugin)
        End Function

        ''' <summary>
        ''' Compares lower-cased names, so the match ignores case, and returns the first match or
        ''' Nothing if no plugin matches.
        ''' </summary>
        Public Function Item(ByVal Name As String) As IPlugin
            For Each plugin_obj As IPlugin In Me.InnerList
                If LCase(plugin_obj.Name).CompareTo(LCase(Name)) = 0 Then
                    Return plugin_obj
                End If
            Next
            Return Nothing
        End Function

        Public Sub Remove(ByVal Plugin As IPlugin)
            Me.InnerList.Remove(Plugin)
        End Sub

        Private iPluginCollection As New Collection()

        ''' <summary>
        ''' Public so it can be the handler target, and Add does not wire it up by itself.
        ''' </summary>
        Public Sub StateChanged(ByVal Plugin As IPlugin, ByVal PreviousState As PluginState, ByVal CurrentState As PluginState)
            RaiseEvent PluginStateChanged(Plugin, PreviousState, CurrentState)
        End Sub
    End Class
End Namespace
