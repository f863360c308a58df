''' <summary>
''' Cua so chinh: bang luong va menu goi cac chuc nang.
''' </summary>
Friend Class MainForm

End Class
