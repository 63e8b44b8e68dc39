Imports mifare_one_demo
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests

    <Fact>
    Public Sub LoadsWithCom2Baud19200AndBlock4Selected()
        Using form As New Form1()
            form.Show()
            Assert.Equal("COM2", form.cboCOM.Text)
            Assert.Equal("19200", form.cboBAUD.Text)
            Assert.Equal("4", form.cboBlockNo.Text)
        End Using
    End Sub

End Class
