' Lets the user pick a deadline file and check that it loads, reporting the result in lblMsg.
' Browsing starts in the deadline folder under the data path shown in lblDataPath, and the chosen
' name goes into txtDLName, which btnGo then hands to BatUtil.GetDeadlineSettings.
Imports BatWatchFunctions

Public Class FormTestDL

    Public Sub New()
        MyBase.New()


        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "    Form Control"

    Private Sub FormTestDL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TStr = BatUtil.GetSet(lblDataPath.Text, BatUtil.regDataPath)
        txtDLName.Text = ""
        txtDLName.Focus()
        lblMsg.Text = ""
        SetHelp()

    End Sub

    Private Sub SetHelp()
        HP1.HelpNamespace = BatUtil.HelpFileName

        TT1.SetToolTip(lblDataPath, "The path where BatWatch places its application data.")
        TT1.SetToolTip(txtDLName, "The Deadline File name, including path and file extention.")
        TT1.SetToolTip(btnGo, "Syntax check the Action File.")
        TT1.SetToolTip(btnBrowse, "Display the folder containing Deadline Files.")
        TT1.SetToolTip(btnClear, "Clear the message area.")
        TT1.SetToolTip(lblMsg, "Status information from each command sent.")
    End Sub

#End Region

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        'Browse for new file name
        dlg1.InitialDirectory = lblDataPath.Text & "\" & BatUtil.DLDir
        dlg1.Multiselect = False
        ' Puts the process's current directory back after the dialog closes, so browsing does not
        ' change it for later relative paths.
        dlg1.RestoreDirectory = True
        dlg1.AddExtension = True
        dlg1.Title = "Select a Deadline"
        ' Cancelling leaves any name already typed in txtDLName untouched.
        If dlg1.ShowDialog = DialogResult.OK Then
            txtDLName.Text = dlg1.FileName
        End If
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim DL As New DeadLineRec

        'Test the named file
        DL = BatUtil.GetDeadlineSettings(txtDLName.Text)
        ' The outcome is read from the shared BatUtil.EMsg set by the call above; an empty message
        ' is reported as OK.
        If BatUtil.EMsg <> "" Then
            lblMsg.Text = BatUtil.EMsg
        Else
            lblMsg.Text = "OK"
        End If

    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        lblMsg.Text = ""
    End Sub
End Class
