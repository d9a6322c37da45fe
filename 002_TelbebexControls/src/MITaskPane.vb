Partial Class MITaskPane
End Class
