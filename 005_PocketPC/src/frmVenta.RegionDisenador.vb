Imports System.Data.SqlClient
Imports Microsoft.WindowsCE.Forms

Partial Public Class frmVenta
    Inherits PocketPC.frmBase

#Region " Windows Form Designer generated code "

#End Region

End Class
