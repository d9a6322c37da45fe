Partial Class TaskFrame
End Class
