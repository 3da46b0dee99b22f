' Lists the plugin states that StateChanged reports, with fixed numeric values.
Namespace belmeNia.PluginManager
    Public Enum PluginState
        Stopped = 0
        Running = 1
        Paused = 2
        [Error] = 3
    End Enum
End Namespace
