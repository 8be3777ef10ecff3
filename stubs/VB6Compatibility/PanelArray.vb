' Stand-in for the Visual Basic 6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6):
' PanelArray, a Visual Basic 6 control array of panels (the panels reached by their index).
Imports System.ComponentModel

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Class PanelArray
        Inherits Component

        Private ReadOnly mPanels As New Dictionary(Of Integer, Panel)

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        ' Puts a panel into the array at Index.
        Public Sub SetIndex(ByVal Item As Panel, ByVal Index As Integer)
            mPanels(Index) = Item
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Panel
            Get
                Return mPanels(Index)
            End Get
        End Property

    End Class

End Namespace
