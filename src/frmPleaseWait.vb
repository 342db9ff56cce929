''' <summary>
''' This form is shown by BindDataGrid while the statement loads, and closed when the load ends.
''' </summary>
Public Class frmPleaseWait

End Class
