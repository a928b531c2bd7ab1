' Lets the user pick an Action File and syntax-check it, reporting the result in a message label.
' Load fills lblDataPath through BatUtil.GetSet, and Browse builds its starting folder from that
' label. Browse or typing puts a file path into txtActionID. Go passes that text to
' BatUtil.GetActionID and shows BatUtil.EMsg, or "OK" when it is empty.
Option Explicit On 
Option Strict On

Imports BatWatchFunctions

Public Class FormTestAction

    Private Sub FormTestAction_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' load the physical directory for our data 
        TStr = BatUtil.GetSet(lblDataPath.Text, BatUtil.regDataPath, False)

        ' clear message area  
        txtActionID.Text = ""
        lblMsg.Text = ""

        ' set focus on the ActionID box  
        txtActionID.Focus()

        lblMsg.Text = ""
        ' set up help path, etc. 
        SetHelp()
    End Sub

    Private Sub SetHelp()
        HP1.HelpNamespace = BatUtil.HelpFileName
        TT1.SetToolTip(lblDataPath, "The path where BatWatch places its application data.")
        TT1.SetToolTip(txtActionID, "The Action File name, including path and file extention.")
        TT1.SetToolTip(btnGo, "Syntax check the Action File.")
        TT1.SetToolTip(btnBrowse, "Display the folder containing Action Files.")
        TT1.SetToolTip(btnClear, "Clear the message area.")
        TT1.SetToolTip(lblMsg, "Status information from each command sent.")
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' find the Action File to work with  
        dlg1.InitialDirectory = lblDataPath.Text & "\" & BatUtil.ActionDir
        dlg1.Multiselect = False
        dlg1.RestoreDirectory = True
        dlg1.AddExtension = True
        dlg1.Title = "Select an Action ID"
        If dlg1.ShowDialog() = DialogResult.OK Then
            ' The full path, including extension, is what btnGo_Click passes on unchanged.
            txtActionID.Text = dlg1.FileName
        End If
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim r As ActionRec = New ActionRec 'temp record for data entry 
        ' The returned record is not read afterwards; success is judged only by BatUtil.EMsg being
        ' empty after this call.
        r = BatUtil.GetActionID(txtActionID.Text)
        If BatUtil.EMsg <> "" Then
            lblMsg.Text = BatUtil.EMsg
        Else
            lblMsg.Text = "OK"
        End If

    End Sub
    ''' <summary>
    ''' Works from dlg1.FileName, not inVal. It keeps the last backslash segment and then the text
    ''' before its first dot, so "C:\Data\a.b.act" yields "a".
    ''' </summary>
    Private Function StripActionID(ByVal inVal As String) As String
        Dim edel(), fdel() As Char
        Dim d1, d2 As String
        Dim iTmp(), iTmp2() As String
        d1 = "\"
        edel = d1.ToCharArray()
        d2 = "."
        fdel = d2.ToCharArray()

        iTmp2 = dlg1.FileName.Split(edel)
        iTmp = iTmp2(UBound(iTmp2)).Split(fdel)
        Return iTmp(0)

    End Function

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' clear the output message box 
        lblMsg.Text = ""
    End Sub

End Class
