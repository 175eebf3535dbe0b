Imports TestShape

Public Class FormJobTests

    <Fact>
    Public Sub MainWindowComesUpReset()
        Dim frm As New Form1()
        ' The form must be shown, since a control's Visible reads false while its form is hidden,
        ' and the group-box checks would then fail.
        frm.Show()
        Try
            Assert.Equal(0, frm.TransTypeComboBox.SelectedIndex)
            Assert.False(frm.TransOnSiteCheckBox.Checked)
            Assert.True(frm.ResPathGroupBox.Visible)
            Assert.False(frm.DefaultCoordinateGroupBox.Visible)
            ' The temporary folder defaults to the start-up path with "\Tmp" joined by a
            ' backslash, whatever the platform's separator.
            Assert.Equal(Application.StartupPath & "\Tmp", frm.TmpPathTextBox.Text)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub InPlaceAndModeSwitchTheBoxes()
        Dim frm As New Form1()
        frm.Show()
        Try
            frm.ResPathTextBox.Text = "/res"
            ' Turning in-place on hides the result-folder group and clears its path; turning it
            ' off shows the group again but also clears the path.
            frm.TransOnSiteCheckBox.Checked = True
            Assert.False(frm.ResPathGroupBox.Visible)
            Assert.Equal("", frm.ResPathTextBox.Text)
            frm.ResPathTextBox.Text = "/res"
            frm.TransOnSiteCheckBox.Checked = False
            Assert.True(frm.ResPathGroupBox.Visible)
            Assert.Equal("", frm.ResPathTextBox.Text)

            frm.TransTypeComboBox.SelectedIndex = 1
            Assert.True(frm.DefaultCoordinateGroupBox.Visible)
            Assert.True(frm.TmpPathGroupBox.Visible)
            ' Of the three modes checked, only mode 2 hides the temporary-folder group, and only
            ' mode 0 hides the default-system group.
            frm.TransTypeComboBox.SelectedIndex = 2
            Assert.True(frm.DefaultCoordinateGroupBox.Visible)
            Assert.False(frm.TmpPathGroupBox.Visible)
            frm.TransTypeComboBox.SelectedIndex = 0
            Assert.False(frm.DefaultCoordinateGroupBox.Visible)
            Assert.True(frm.TmpPathGroupBox.Visible)
        Finally
            frm.Close()
        End Try
    End Sub

End Class
