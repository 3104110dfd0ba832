' Stand-in for the AutoCAD host (Autodesk.AutoCAD.Geometry and Autodesk.AutoCAD.Colors): points,
' vectors and colours.
Imports System.Globalization

Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>
    ''' Red, Green and Blue stay 0 for any index here, unlike AutoCAD, where an index colour reports
    ''' the red, green and blue of its palette entry.
    ''' </summary>
    Public Structure Point3d
        Public Shared ReadOnly Property Origin As New Point3d(0, 0, 0)
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function DistanceTo(point As Point3d) As Double
            Return Math.Sqrt((X - point.X) ^ 2 + (Y - point.Y) ^ 2 + (Z - point.Z) ^ 2)
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    Public Structure Vector3d
        Public Shared ReadOnly Property ZAxis As New Vector3d(0, 0, 1)
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure

End Namespace

Namespace Autodesk.AutoCAD.Colors

    Public Enum ColorMethod
        ByLayer
        ByBlock
        ByColor
        ByAci
    End Enum

    ''' <summary>
    ''' A colour either by index (ACI, 256 for ByLayer) or as true colour (red, green, blue).
    ''' </summary>
    Public NotInheritable Class Color
        Public ReadOnly Property ColorMethod As ColorMethod
        Public ReadOnly Property ColorIndex As Short
        Public ReadOnly Property Red As Byte
        Public ReadOnly Property Green As Byte
        Public ReadOnly Property Blue As Byte

        Private Sub New(method As ColorMethod, index As Short, red As Byte, green As Byte, blue As Byte)
            ColorMethod = method
            ColorIndex = index
            Me.Red = red
            Me.Green = green
            Me.Blue = blue
        End Sub

        Public Shared Function FromRgb(red As Byte, green As Byte, blue As Byte) As Color
            Return New Color(ColorMethod.ByColor, -1, red, green, blue)
        End Function

        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            Return New Color(colorMethod, colorIndex, 0, 0, 0)
        End Function
    End Class

End Namespace
