''' <summary>
''' Names the three columns of a nodes table by their position.
''' </summary>
Public Enum EnmNodesTableCols
    ComputerID
    ComputerName
    CurrentState
End Enum
