' Stand-in for the AutoCAD host (Autodesk.AutoCAD.Windows): a palette set as a plain modeless
' WinForms window titled with the set's name, each palette on a tab. It does not dock.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Autodesk.AutoCAD.Windows

    <Flags>
    Public Enum PaletteSetStyles
        ShowPropertiesMenu = 1
        ShowAutoHideButton = 2
        ShowCloseButton = 4
        Snappable = 8
    End Enum

    Public Enum DockSides
        None
        Left
        Right
        Top
        Bottom
    End Enum

    Public Class PaletteSet
        Private ReadOnly window As New Form With {.ShowInTaskbar = False, .FormBorderStyle = FormBorderStyle.SizableToolWindow}
        Private ReadOnly tabs As New TabControl With {.Dock = DockStyle.Fill}

        ''' <summary>
        ''' Style is only stored and never read, so the window shows no properties menu, auto-hide
        ''' or snapping whatever flags are set, unlike an AutoCAD palette set.
        ''' </summary>
        Public Property Style As PaletteSetStyles
        Public Property Dock As DockSides

        Public Sub New(name As String)
            window.Text = name
            window.Controls.Add(tabs)
            ' Closing only hides the palette set, so the next ShowPalette shows it again.
            AddHandler window.FormClosing, Sub(sender, e)
                                               e.Cancel = True
                                               window.Hide()
                                           End Sub
        End Sub

        Public Property Visible As Boolean
            Get
                Return window.Visible
            End Get
            Set(value As Boolean)
                window.Visible = value
            End Set
        End Property

        Public Property Size As Size
            Get
                Return window.Size
            End Get
            Set(value As Size)
                window.Size = value
            End Set
        End Property

        Public Property MinimumSize As Size
            Get
                Return window.MinimumSize
            End Get
            Set(value As Size)
                window.MinimumSize = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return tabs.TabPages.Count
            End Get
        End Property

        Public Sub Add(name As String, control As Control)
            Dim page As New TabPage(name)
            control.Dock = DockStyle.Fill
            page.Controls.Add(control)
            tabs.TabPages.Add(page)
        End Sub
    End Class

End Namespace
