Partial Class CheckWeb

End Class
