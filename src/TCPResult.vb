''' <summary>
''' The add-on's answer to one request. HTTPResult is the HTTP status code as text ("200" on
''' success); when nothing answered it stays empty and Description holds the error's message.
''' </summary>
Public Class TCPResult
    Public HTTPResult As String = String.Empty
    Public Description As String = String.Empty
    Public RawData As String = String.Empty
End Class
