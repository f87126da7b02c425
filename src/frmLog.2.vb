Imports System.Net.Sockets
Imports System.Math
Imports System.Data.OleDb
Imports System.ComponentModel

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

End Class
