Imports System.Windows.Forms.InputLanguageChangingEventArgs
''' <summary>
''' Declares a public class Form with no fields, properties or methods.
''' </summary>
Public Class Form
End Class
