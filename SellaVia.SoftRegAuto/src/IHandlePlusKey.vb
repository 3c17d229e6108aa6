' Contract for checking data validity and for querying, adding or removing a plus key.
Imports System.Windows.Forms.PropertyManager

Public Interface IHandlePlusKey
    ReadOnly Property DataOk() As Boolean
    Function HasKey() As Boolean
    Sub AddKey()
    Sub RemoveKey()

End Interface
