''' <summary>
''' Shows the product, version, company and copyright of the add-in.
''' </summary>
Public NotInheritable Class AboutBox1
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabelProductName As New Label
    Friend WithEvents LabelVersion As New Label
    Friend WithEvents LabelCompanyName As New Label
    Friend WithEvents LabelCopyright As New Label
    Friend WithEvents OKButton As New Button

    Public Sub New()
        Dim intTop As Integer = 12
        ' Each label gets a 320 by 20 box, placed every 26 pixels from y=12, so the labels sit at
        ' 12, 38, 64 and 90 and intTop ends at 116.
        For Each lblInfo As Label In New Label() {LabelProductName, LabelVersion, LabelCompanyName, LabelCopyright}
            lblInfo.SetBounds(12, intTop, 320, 20)
            Controls.Add(lblInfo)
            intTop += 26
        Next
        OKButton.Text = "&OK"
        OKButton.DialogResult = DialogResult.OK
        ' The button sits 6 pixels below the last label slot (y=122), and its right edge
        ' (257+75=332) lines up with the labels.
        OKButton.SetBounds(257, intTop + 6, 75, 23)
        Controls.Add(OKButton)
        AcceptButton = OKButton
        ' Enter and Esc both press the same button, so the dialog always closes with
        ' DialogResult.OK.
        CancelButton = OKButton
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ' A height of 116+41=157 leaves 12 pixels below the button, which ends at 122+23=145.
        ClientSize = New Size(344, intTop + 41)
    End Sub

    Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The texts are filled at Load from the assembly's attributes, not in the constructor.
        Me.Text = String.Format("About {0}", My.Application.Info.Title)
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        Me.LabelCopyright.Text = My.Application.Info.Copyright
    End Sub

End Class
