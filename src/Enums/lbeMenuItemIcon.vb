' Menu item icon codes as Integer: None is 0, then AddNew 1 counting up to view_listA 28, so
' declared order sets every code.
Namespace Enums
Public Enum lbeMenuItemIcon
    None = 0
    AddNew
    Clear
    Config
    Copy
    Cut
    Delete
    FriendIcon
    Group
    InterfaceIcon
    Modify
    NodeLeaf
    Package
    Paste
    Print
    PrivateIcon
    Properties
    ProtectedIcon
    Redo
    RootPackage
    Save
    SaveAll
    GoBack '相当于Access中的 查看上一条记录
    GoPrevious '相当于Access中的 查看下一条记录
    StateStart
    StateStop
    TotalIcon
    view_list_treeA
    view_listA
End Enum
End Namespace
