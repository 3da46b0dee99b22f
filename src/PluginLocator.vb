Option Strict On
Imports System.IO
Imports System.Reflection

Namespace belmeNia.PluginManager
    <Serializable()> _
    Public Class PluginLocator
        Sub New()
            'Do Nothing
        End Sub

        Public Function FindPlugins(ByVal path As String) As PluginCollection
            ' A missing folder gives Nothing, not an empty collection, so callers must check.
            If Directory.Exists(path) = False Then
                Return Nothing
            Else
                Dim pluginCollection As New PluginCollection()

                For Each pluginPath As String In Directory.GetFiles(path, "*.*")
                    Try
                        Dim pluginAssembly As Assembly = Assembly.LoadFrom(pluginPath)

                        ' A file that is not an assembly, or whose types can't be loaded, is skipped.
                        For Each t As Type In pluginAssembly.GetTypes()
                            For Each i As Type In t.GetInterfaces()
                                If GetType(belmeNia.PluginManager.IPlugin) Is i AndAlso Not t.IsAbstract Then
                                    ' A plugin whose constructor or OnLoad throws is kept out, like
                                    ' one whose OnLoad returns False; the file's other plugins load.
                                    Try
                                        Dim obj As belmeNia.PluginManager.IPlugin = CType(Activator.CreateInstance(t), belmeNia.PluginManager.IPlugin)
                                        ' Only plugins whose OnLoad returns True are kept and get
                                        ' their state changes relayed.
                                        If obj.OnLoad() = True Then
                                            AddHandler obj.StateChanged, AddressOf pluginCollection.StateChanged
                                            pluginCollection.Add(obj)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            Next
                        Next

                    Catch ex As Exception
                    End Try
                Next

                Return pluginCollection
            End If
        End Function
    End Class
End Namespace
