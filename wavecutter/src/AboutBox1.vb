''' <summary>
''' バージョン情報
''' </summary>
Public NotInheritable Class AboutBox1

    Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' My.Application.Info takes the product name and version from the assembly's attributes.
        LabelProductName.Text = My.Application.Info.ProductName
        ' The full assembly version number follows the word "Version".
        LabelVersion.Text = "Version " & My.Application.Info.Version.ToString()
    End Sub

End Class
