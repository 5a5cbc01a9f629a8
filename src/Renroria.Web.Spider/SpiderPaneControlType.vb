''' <summary>
''' Kinds a pane control can take, each with an explicitly fixed integer value.
''' </summary>
Public Enum SpiderPaneControlType
    Menu = 0
    Component = 1
    Page = 2
    Ignored = 3
End Enum
