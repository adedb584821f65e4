''' <summary>
''' One folder-listing entry, filled by WebDavClient from a PROPFIND response.
''' </summary>
Public Class VoceWebDav
    Public Property Nome As String
    Public Property PercorsoRelativo As String
    Public Property IsCartella As Boolean
    Public Property UltimaModifica As DateTime?
End Class
