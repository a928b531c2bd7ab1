' Builds the About dialog's text when the form loads and closes it when OK is pressed. The text is
' assembled in one label from BatUtil's version values, the running assembly's version, and the
' contact fields of BatUtil.QUAVABEXInfo.
Partial Class FormAbout

    Public Sub New()
        ' InitializeComponent must run before Load fires, because the Load handler writes into
        ' lblText.
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub FormAbout_Load(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
                               Handles MyBase.Load
        ' Populate form with version and company information

        Dim version As String = System.Convert.ToString(BatUtil.CurrentVersion.Major) & "." & _
                                System.Convert.ToString(BatUtil.CurrentVersion.Minor) & " " & _
                                BatUtil.ZeroFill(BatUtil.CurrentVersion.Build, 4)

        lblText.Text = "BatWatch for Windows" & Chr(174) & " - Version " & version & ControlChars.CrLf
        lblText.Text &= "REGISTERED VERSION. LICENSE REQUIRED" & ControlChars.CrLf

        ' Read the version number (set in AssemblyInfo.vb)
        Dim VerNumber As String
        VerNumber = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        lblText.Text &= "Assembly Level  -  " & VerNumber & ControlChars.CrLf

        lblText.Text &= ControlChars.CrLf

        lblText.Text &= BatUtil.QUAVABEXInfo.QUAVABEXName & ControlChars.CrLf
        lblText.Text &= BatUtil.QUAVABEXInfo.QUAVABEXAddr1 & ControlChars.CrLf
        ' An empty second address line is skipped so no blank line appears.
        If Not (BatUtil.QUAVABEXInfo.QUAVABEXAddr2 = "") Then
            lblText.Text &= BatUtil.QUAVABEXInfo.QUAVABEXAddr2 & ControlChars.CrLf
        End If
        lblText.Text &= BatUtil.QUAVABEXInfo.QUAVABEXCity & ", " & BatUtil.QUAVABEXInfo.QUAVABEXState & _
                        "  " & BatUtil.QUAVABEXInfo.QUAVABEXZip5 & ControlChars.CrLf & ControlChars.CrLf
        lblText.Text &= "Phone: " & BatUtil.QUAVABEXInfo.QUAVABEXPhone & ControlChars.CrLf
        lblText.Text &= "Fax: " & BatUtil.QUAVABEXInfo.QUAVABEXFax & ControlChars.CrLf & ControlChars.CrLf

        lblText.Text &= BatUtil.QUAVABEXInfo.QUAVABEXHomePage & ControlChars.CrLf
        lblText.Text &= BatUtil.QUAVABEXInfo.QUAVABEXSalesEmail & ControlChars.CrLf
        lblText.Text &= BatUtil.QUAVABEXInfo.QUAVABEXTechEmail & ControlChars.CrLf & ControlChars.CrLf

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Setting DialogResult on a form shown with ShowDialog closes it and returns OK to the
        ' caller.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
