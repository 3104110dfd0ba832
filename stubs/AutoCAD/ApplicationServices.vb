' Stand-in for the AutoCAD host (Autodesk.AutoCAD.ApplicationServices): one active document with
' a new drawing, and modal dialogs.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection

        Public Shared Function ShowModalDialog(formToShow As Form) As DialogResult
            Return formToShow.ShowDialog()
        End Function
    End Class

    Public Class DocumentCollection
        Public ReadOnly Property MdiActiveDocument As New Document
    End Class

    Public Class Document
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Editor As New Editor
        ''' <summary>
        ''' The instance of each command class that runs this document's instance command methods.
        ''' </summary>
        Friend ReadOnly CommandObjects As New Dictionary(Of Type, Object)

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function
    End Class

    ''' <summary>
    ''' Commands and palettes run on the one thread of the command line, so the lock has nothing
    ''' to hold off.
    ''' </summary>
    Public Class DocumentLock
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
