Option Compare Text
Imports System
Imports Microsoft

Imports System.Web.SessionState
Imports System.Web

Imports torveVex.DB

''' <summary>
''' Declares no members, so all application-level behaviour comes from iChangeGlobal.
''' </summary>
Public Class [Global]
    Inherits iChangeGlobal

End Class
