' Plain data holder of six public properties whose strings and list start empty rather than
' Nothing, and whose Long starts at zero.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

Public Class InfoAggiornamento

    Public Property Versione As String = ""
    Public Property Data As String = ""
    Public Property Url As String = ""
    Public Property Sha256 As String = ""
    Public Property Dimensione As Long
    Public Property Novita As List(Of String) = New List(Of String)()
End Class
