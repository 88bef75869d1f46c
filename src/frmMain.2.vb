#Region " References / Options"
Option Strict Off
Imports System.IO.File
Imports System.Threading
Imports System.Math

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
#End Region

End Class
