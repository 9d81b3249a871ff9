' Resets the receiving form on load: file details blank, a waiting-to-receive status and an empty
' progress bar.
Option Strict Off
Option Explicit On

Public Class frmRcving
	
	
	Private Sub frmRcving_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		lblNowByte.Text = ""
		lblFDate.Text = ""
		lblFileSize.Text = ""
		lblFtime.Text = ""
		lblFileName.Text = ""
		
		lblStatus.Text = "受信待機中・・・"
		
        ' The bar starts at zero before any transfer reports progress.
        ProgressBar1.Value = 0

    End Sub
End Class
