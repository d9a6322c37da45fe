Imports System.IO
Imports System.Net.Mime

Public Class EmailFields
	Implements ICloneable
	Public [To] As String
	Public Subject As String
	Public Body As String
	Public IsMessageBox As Boolean
	Public Attachments As New List(Of Attachment)

	''' <summary>
	''' One file attached to the mail.
	''' </summary>
	Public Class Attachment
		Public FileName As String
		Public Stream As MemoryStream = Nothing
		Public Type As New ContentType("application/pdf")
	End Class

	' The single-attachment fields name the first attachment; setting one adds it when missing.
	Public Property AttachmentFileName() As String
		Get
			Return If(Attachments.Count = 0, Nothing, Attachments(0).FileName)
		End Get
		Set(ByVal value As String)
			FirstAttachment.FileName = value
		End Set
	End Property

	Public Property AttachmentStream() As MemoryStream
		Get
			Return If(Attachments.Count = 0, Nothing, Attachments(0).Stream)
		End Get
		Set(ByVal value As MemoryStream)
			FirstAttachment.Stream = value
		End Set
	End Property

	Public Property AttachmentType() As ContentType
		Get
			Return If(Attachments.Count = 0, Nothing, Attachments(0).Type)
		End Get
		Set(ByVal value As ContentType)
			FirstAttachment.Type = value
		End Set
	End Property

	Private ReadOnly Property FirstAttachment() As Attachment
		Get
			If Attachments.Count = 0 Then Attachments.Add(New Attachment)
			Return Attachments(0)
		End Get
	End Property

	Public Function Clone() As Object Implements System.ICloneable.Clone
		' Shallow copy: the clone shares this instance's Attachments list and its attachments.
		Return MemberwiseClone()
	End Function
End Class
