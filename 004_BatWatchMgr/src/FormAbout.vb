Imports ModPublic.BatUtil

Partial Class FormAbout

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub FormAbout_Load(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
                               Handles MyBase.Load
        ' Populate form with version and company information

        Dim version As String = System.Convert.ToString(CurrentVersion.Major) & "." & _
                                System.Convert.ToString(CurrentVersion.Minor) & " " & _
                                ZeroFill(CurrentVersion.Build, 4)

        lblText.Text = "BatWatch for Windows" & Chr(174) & " - Version " & version & ControlChars.CrLf
        lblText.Text &= "REGISTERED VERSION. LICENSE REQUIRED" & ControlChars.CrLf

        ' Read the version number (set in AssemblyInfo.vb)
        Dim VerNumber As String
        VerNumber = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        lblText.Text &= "Assembly Level  -  " & VerNumber & ControlChars.CrLf

        lblText.Text &= ControlChars.CrLf

        lblText.Text &= QUAVABEXInfo.QUAVABEXName & ControlChars.CrLf
        lblText.Text &= QUAVABEXInfo.QUAVABEXAddr1 & ControlChars.CrLf
        ' VB treats Nothing as equal to "", so a missing or empty second address line is skipped
        ' instead of leaving a blank line.
        If Not (QUAVABEXInfo.QUAVABEXAddr2 = "") Then
            lblText.Text &= QUAVABEXInfo.QUAVABEXAddr2 & ControlChars.CrLf
        End If
        lblText.Text &= QUAVABEXInfo.QUAVABEXCity & ", " & QUAVABEXInfo.QUAVABEXState & _
                        "  " & QUAVABEXInfo.QUAVABEXZip5 & ControlChars.CrLf & ControlChars.CrLf
        lblText.Text &= "Phone: " & QUAVABEXInfo.QUAVABEXPhone & ControlChars.CrLf
        lblText.Text &= "Fax: " & QUAVABEXInfo.QUAVABEXFax & ControlChars.CrLf & ControlChars.CrLf

        lblText.Text &= QUAVABEXInfo.QUAVABEXHomePage & ControlChars.CrLf
        lblText.Text &= QUAVABEXInfo.QUAVABEXSalesEmail & ControlChars.CrLf
        lblText.Text &= QUAVABEXInfo.QUAVABEXTechEmail & ControlChars.CrLf & ControlChars.CrLf

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Under ShowDialog, setting DialogResult closes the dialog and returns OK to the caller; a
        ' form opened with Show stays open.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
