Imports System.IO
Imports System.Net.Mime

Public Class EmailFields
	Implements ICloneable
	Public [To] As String
	Public Subject As String
	Public Body As String
	Public AttachmentFileName As String
	Public AttachmentStream As MemoryStream = Nothing
	Public AttachmentType As New ContentType("application/pdf")
	Public IsMessageBox As Boolean

	Public Function Clone() As Object Implements System.ICloneable.Clone
		' Shallow copy: the clone shares this instance's AttachmentStream and AttachmentType
		' objects.
		Return MemberwiseClone()
	End Function
End Class
