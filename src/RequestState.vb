' Groups the state of one HTTP request being read: the request, its response stream, a byte
' buffer, a UTF-8 decoder and the accumulated text.
Imports System.Net
Imports System.Text
Imports System.IO

Public Class RequestState

	' This class stores the State of the request.
	Const BUFFER_SIZE As Integer = 1024
	Public RequestData As New StringBuilder("")
	''' <summary>
	''' VB array bounds are inclusive, so this buffer holds 1025 bytes.
	''' </summary>
	Public BufferRead(BUFFER_SIZE) As Byte
	Public Request As HttpWebRequest = Nothing
	Public ResponseStream As Stream = Nothing
	Public StreamDecode As Decoder = Encoding.UTF8.GetDecoder
	''' <summary>
	''' Takes ResponseStream's value at construction, which is Nothing, and later assignments to
	''' ResponseStream leave this field unchanged.
	''' </summary>
	Public streamreader As Stream = ResponseStream
End Class
