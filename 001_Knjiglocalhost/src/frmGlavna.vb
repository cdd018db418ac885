Namespace Global.Knjig

    ''' <summary>
    ''' The main window of the Knjig program, opened by My.MyApplication.OnCreateMainForm.
    ''' </summary>
    Public Class frmGlavna
        Inherits System.Windows.Forms.Form
    End Class
End Namespace
