' Six named values; IP is 1 and each later one is one higher, through 6.
Namespace Core

Public Enum ListViewColumnHeaders
    IP = 1
    Port
    Group
    Status
    Open
    Closed
End Enum

End Namespace
