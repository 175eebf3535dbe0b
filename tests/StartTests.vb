Imports TestShape

Public Class StartTests

    <Fact>
    Public Sub MainWindowComesUpReset()
        Dim frm As New Form1()
        frm.Show()
        Try
            Assert.Equal(0, frm.TransTypeComboBox.SelectedIndex)
            Assert.False(frm.TransOnSiteCheckBox.Checked)
            Assert.True(frm.ResPathGroupBox.Visible)
            Assert.False(frm.DefaultCoordinateGroupBox.Visible)
            Assert.Equal(Application.StartupPath & "\Tmp", frm.TmpPathTextBox.Text)
        Finally
            frm.Close()
        End Try
    End Sub

End Class
