' Declares a UITypeEditor subclass that keeps the base editor's behavior unchanged.
Imports System.Drawing.Design

Public Class SimpleEditor
    Inherits UITypeEditor

End Class
