''' <summary>
''' Service dialog, opened from frm_main with the current file name in txt_filename.
''' </summary>
Public Class frm_pw

End Class
