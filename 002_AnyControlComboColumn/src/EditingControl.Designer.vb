Imports System.ComponentModel.Design
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Windows.Forms.Layout
Imports Microsoft.Win32

Partial Public Class EditingControl
    Inherits Control

End Class
