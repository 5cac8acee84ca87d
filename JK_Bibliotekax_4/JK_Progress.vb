Public Class JK_Progress
End Class
