' Stand-in for Microsoft.VisualBasic.Compatibility (the VB6 compatibility library), which is
' neither in Mono nor served by NuGet. It holds only what the program calls: VB6.Format, handed
' on to the VB runtime's Strings.Format, and TextBoxArray, the control array that
' frmOptions1.txtNodes is. Compiled into the program (BRISK.vbproj includes stubs/VB6).
Option Strict On
Option Explicit On

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>Formats a value with a VB format style, e.g. Format(1.25, "0.0") = "1.3".</summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

    End Module

    ''' <summary>
    ''' A control array of text boxes: each box is registered under an index with SetIndex and
    ''' read back as txtNodes(index).
    ''' </summary>
    Public Class TextBoxArray
        Private ReadOnly boxes As New Global.System.Collections.Generic.SortedDictionary(Of Short, Global.System.Windows.Forms.TextBox)

        Public Sub SetIndex(ByVal box As Global.System.Windows.Forms.TextBox, ByVal Index As Short)
            boxes(Index) = box
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Short) As Global.System.Windows.Forms.TextBox
            Get
                Return boxes(Index)
            End Get
        End Property
    End Class

End Namespace
