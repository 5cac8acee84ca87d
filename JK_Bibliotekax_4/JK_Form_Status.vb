Public Class JK_Form_Status
End Class
