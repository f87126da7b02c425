' Exposes the text box column's protected preferred-size measurement so callers can size a cell
' for a string.
Imports System.Windows.Forms

Namespace General
    Public Class xDataGridTextBoxColumn
        Inherits DataGridTextBoxColumn

        Public Function GetPrefSize(ByVal g As Drawing.Graphics, ByVal thisString As String) As Drawing.Size
            Return GetPreferredSize(g, thisString)
        End Function

    End Class
End Namespace
