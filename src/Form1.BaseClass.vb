Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.SystemColors

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

End Class
