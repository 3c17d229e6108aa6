' Records a control's position, size and name in a serializable form; Size is held as a Point, so
' X is the width and Y the height, as the debugger display shows.
Imports System.Diagnostics
Imports System.Xml.Serialization

<Serializable>
<DebuggerDisplay("{DebuggerDisplay}")>
Public Class ControlTagInfo
    Public Property Location As Point
    Public Property Size As Point
    Public Property Name As String

    Private ReadOnly Property DebuggerDisplay As String
        Get
            Return $"Location: {Location.X},{Location.Y}  Size: {Size.X},{Size.Y}   Name {Name}  "
        End Get
    End Property

End Class
